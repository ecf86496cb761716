''' <summary>
''' Holds only constants, no state or methods: numeric command codes for the editor, split into
''' fixed blocks by value. The blocks are the contiguous editor codes from 1 to 396, history and
''' window-list bases from 1024, internal and add-on codes from 4096 to 4199, virtual menu codes
''' from 5000 to 5299, filters from 6000 to 6999, and popup and command-bar codes from 7000 to 7999.
''' Callers can classify a code by testing it against the START and END pairs, and can find a
''' numbered item by adding its index to the first code of a series. Most codes are Short and the
''' popup items are Integer, and every value fits in a Short.
''' </summary>
Module basHMConst
    'HM定義割り込みコマンドの開始定数
    Public Const WM_USER As Integer = &H400

    ''' <summary>
    ''' Editor codes start at 1, and no command here uses 0.
    ''' </summary>
    Public Const CMD_NEW_FILE As Short = 1
    ''' <summary>
    ''' CMD_PREV_MARK is 2 but CMD_NEXT_MARK is 181, so the opposite direction of a mark command
    ''' cannot be found by adding or subtracting one.
    ''' </summary>
    Public Const CMD_PREV_MARK As Short = 2
    Public Const CMD_SAVEAS As Short = 3
    Public Const CMD_OPEN As Short = 4
    Public Const CMD_SAVE As Short = 5
    Public Const CMD_CLOSE_AND_OPEN As Short = 6
    Public Const CMD_APPENDSAVE As Short = 7
    Public Const CMD_READ_FILE As Short = 8
    Public Const CMD_SAVE_AND_EXIT As Short = 9
    Public Const CMD_EXIT As Short = 10
    Public Const CMD_EXIT_ALL As Short = 11
    Public Const CMD_SAVEEXIT_ALL As Short = 12
    Public Const CMD_REOPEN As Short = 13
    ''' <summary>
    ''' The four cursor moves keep the order up 14, down 15, right 16, left 17. Code that picks a
    ''' direction by offset from CMD_CURSOR_UP depends on that order.
    ''' </summary>
    Public Const CMD_CURSOR_UP As Short = 14
    Public Const CMD_CURSOR_DOWN As Short = 15
    Public Const CMD_CURSOR_RIGHT As Short = 16
    Public Const CMD_CURSOR_LEFT As Short = 17
    Public Const CMD_WORD_RIGHT As Short = 18
    Public Const CMD_WORD_LEFT As Short = 19
    ''' <summary>
    ''' CMD_GO_KAKKO (20) is a separate code from CMD_GO_LEFTKAKKO (185) and CMD_GO_RIGHTKAKKO
    ''' (186). Handling one of them does not handle the other two.
    ''' </summary>
    Public Const CMD_GO_KAKKO As Short = 20
    Public Const CMD_GO_LINE_TOP As Short = 21
    Public Const CMD_GO_LINE_END As Short = 22
    Public Const CMD_GO_FILE_TOP As Short = 23
    Public Const CMD_GO_FILE_END As Short = 24
    Public Const CMD_NEXT_PAGE As Short = 25
    Public Const CMD_PREV_PAGE As Short = 26
    Public Const CMD_ROLL_UP As Short = 27
    Public Const CMD_ROLL_DOWN As Short = 28
    Public Const CMD_GO_SCREEN_TOP As Short = 29
    Public Const CMD_GO_SCREEN_END As Short = 30
    Public Const CMD_FAST_UP As Short = 31
    Public Const CMD_FAST_DOWN As Short = 32
    Public Const CMD_LAST_UPDATED As Short = 33
    Public Const CMD_JUMP As Short = 34
    ''' <summary>
    ''' Undo and redo sit side by side at 35 and 36.
    ''' </summary>
    Public Const CMD_UNDO As Short = 35
    Public Const CMD_REDO As Short = 36
    Public Const CMD_BEGINSELECTION As Short = 37
    Public Const CMD_BEGINRECT As Short = 38
    Public Const CMD_SELECT_ALL As Short = 39
    Public Const CMD_COPY As Short = 40
    Public Const CMD_PASTE As Short = 41
    Public Const CMD_CUT As Short = 42
    Public Const CMD_APPENDCOPY As Short = 43
    Public Const CMD_APPENDCUT As Short = 44
    Public Const CMD_DELETE As Short = 45
    Public Const CMD_DELETE_LINE As Short = 46
    Public Const CMD_DELETE_AFTER As Short = 47
    Public Const CMD_DELETE_BEFORE As Short = 48
    Public Const CMD_DELETE_WORD As Short = 49
    Public Const CMD_BACKSPACE As Short = 50
    Public Const CMD_DUPLICATE_LINE As Short = 51
    Public Const CMD_CASE_CHANGE As Short = 52
    Public Const CMD_CONTROL_CODE As Short = 53
    Public Const CMD_CONFIG As Short = 54
    Public Const CMD_KEYASSIGN As Short = 55
    Public Const CMD_MARK As Short = 56
    Public Const CMD_JUMP_MARK As Short = 57
    Public Const CMD_RECORD As Short = 58
    Public Const CMD_GREP As Short = 59
    Public Const CMD_PLAY As Short = 60
    Public Const CMD_NEXT_HIDEMARU As Short = 61
    Public Const CMD_FIND As Short = 62
    Public Const CMD_FIND_DOWN As Short = 63
    Public Const CMD_FIND_UP As Short = 64
    Public Const CMD_REPLACE As Short = 65
    Public Const CMD_TAG_JUMP As Short = 66
    Public Const CMD_HYPER_LINK As Short = 67
    Public Const CMD_BACK_TAG_JUMP As Short = 68
    ''' <summary>
    ''' Menu n is 68 + n, so CMD_MENU_1 is 69 and CMD_MENU_8 is 76.
    ''' </summary>
    Public Const CMD_MENU_1 As Short = 69
    Public Const CMD_MENU_2 As Short = 70
    Public Const CMD_MENU_3 As Short = 71
    Public Const CMD_MENU_4 As Short = 72
    Public Const CMD_MENU_5 As Short = 73
    Public Const CMD_MENU_6 As Short = 74
    Public Const CMD_MENU_7 As Short = 75
    Public Const CMD_MENU_8 As Short = 76
    ''' <summary>
    ''' CMD_INSERT_LINE takes 77, right after CMD_MENU_8 (76). The menu series therefore has exactly
    ''' eight slots, and a ninth menu computed as 68 + 9 would collide with this code.
    ''' </summary>
    Public Const CMD_INSERT_LINE As Short = 77
    Public Const CMD_RETURN As Short = 78
    Public Const CMD_INSERT As Short = 79
    Public Const CMD_TAB As Short = 80
    Public Const CMD_ENV As Short = 81
    ''' <summary>
    ''' Each virtual-key command comes in a triple: plain, then Shift, then Ctrl. Insert is 82 to
    ''' 84, Delete 85 to 87, Return 88 to 90 and Back 91 to 93, so a modifier code is the plain code
    ''' plus 0, 1 or 2.
    ''' </summary>
    Public Const CMD_VK_INSERT As Short = 82
    Public Const CMD_VK_INSERT_SHIFT As Short = 83
    Public Const CMD_VK_INSERT_CTRL As Short = 84
    Public Const CMD_VK_DELETE As Short = 85
    Public Const CMD_VK_DELETE_SHIFT As Short = 86
    Public Const CMD_VK_DELETE_CTRL As Short = 87
    Public Const CMD_VK_RETURN As Short = 88
    Public Const CMD_VK_RETURN_SHIFT As Short = 89
    Public Const CMD_VK_RETURN_CTRL As Short = 90
    Public Const CMD_VK_BACK As Short = 91
    Public Const CMD_VK_BACK_SHIFT As Short = 92
    Public Const CMD_VK_BACK_CTRL As Short = 93
    Public Const CMD_SELECT_WORD As Short = 94
    Public Const CMD_HELP As Short = 95
    Public Const CMD_ABOUT As Short = 96
    Public Const CMD_WINDOW_VERT As Short = 97
    Public Const CMD_WINDOW_HORZ As Short = 98
    Public Const CMD_WINDOW_CASCADE As Short = 99
    Public Const CMD_WINDOW_TILING As Short = 100
    Public Const CMD_EDIT_MENU As Short = 101
    ''' <summary>
    ''' F10 follows the same plain, Shift, Ctrl pattern at 102, 103 and 104, but it sits apart from
    ''' the other key triples, which end at 93.
    ''' </summary>
    Public Const CMD_VK_F10 As Short = 102
    Public Const CMD_VK_F10_SHIFT As Short = 103
    Public Const CMD_VK_F10_CTRL As Short = 104
    Public Const CMD_SAVE_RECORD As Short = 105
    Public Const CMD_LOAD_RECORD As Short = 106
    Public Const CMD_WINDOW_LIST As Short = 107
    Public Const CMD_TOUPPER As Short = 108
    Public Const CMD_EDIT_COMMAND As Short = 109
    Public Const CMD_PREV_POS As Short = 110
    Public Const CMD_ICON_ALL As Short = 111
    Public Const CMD_COMP_FILE As Short = 112
    Public Const CMD_EXEC_PROGRAM As Short = 113
    Public Const CMD_IMECONV_FORGOT As Short = 114
    Public Const CMD_IMEREGISTERWORD As Short = 115
    Public Const CMD_MSDN_LOOKUP As Short = 116
    Public Const CMD_OPEN_BY_SHELL As Short = 117
    Public Const CMD_OPEN_BY_HIDEMARU As Short = 118
    ''' <summary>
    ''' CMD_COPY2 (119) has a different value from CMD_COPY (40). A check for one does not match the
    ''' other.
    ''' </summary>
    Public Const CMD_COPY2 As Short = 119
    Public Const CMD_PREV_HIDEMARU As Short = 120
    Public Const CMD_IME_SWITCH As Short = 121
    Public Const CMD_SELECT_LINE As Short = 122
    Public Const CMD_PASTE_RECT As Short = 123
    Public Const CMD_FREE_CURSOR As Short = 124
    Public Const CMD_PRINT As Short = 125
    Public Const CMD_TOLOWER As Short = 126
    Public Const CMD_TOHANKAKU As Short = 127
    Public Const CMD_TOZENKAKUHIRA As Short = 128
    Public Const CMD_TOZENKAKUKATA As Short = 129
    Public Const CMD_SAVE_DESKTOP As Short = 130
    Public Const CMD_RESTORE_DESKTOP As Short = 131
    Public Const CMD_CLOSE_AND_NEW As Short = 132
    Public Const CMD_QUIT As Short = 133
    Public Const CMD_RENAME As Short = 134
    Public Const CMD_SHOW_CODE As Short = 135
    Public Const CMD_SHOW_LINENO As Short = 136
    Public Const CMD_TOSPACE As Short = 137
    Public Const CMD_TOTAB As Short = 138
    Public Const CMD_UNDELETE As Short = 139
    Public Const CMD_SPLIT As Short = 140
    Public Const CMD_CLIST As Short = 141
    Public Const CMD_SPLIT_SWITCH As Short = 142
    Public Const CMD_REGIST_MACRO As Short = 143
    Public Const CMD_EXEC_HIDETAGS As Short = 144
    Public Const CMD_REFCOPY As Short = 145
    ''' <summary>
    ''' Macros 1 to 15 are 145 + n, so macro 15 is 160. Macros 16 to 30 resume at 205 further down.
    ''' </summary>
    Public Const CMD_MACRO_1 As Short = 146
    Public Const CMD_MACRO_2 As Short = 147
    Public Const CMD_MACRO_3 As Short = 148
    Public Const CMD_MACRO_4 As Short = 149
    Public Const CMD_MACRO_5 As Short = 150
    Public Const CMD_MACRO_6 As Short = 151
    Public Const CMD_MACRO_7 As Short = 152
    Public Const CMD_MACRO_8 As Short = 153
    Public Const CMD_MACRO_9 As Short = 154
    Public Const CMD_MACRO_10 As Short = 155
    Public Const CMD_MACRO_11 As Short = 156
    Public Const CMD_MACRO_12 As Short = 157
    Public Const CMD_MACRO_13 As Short = 158
    Public Const CMD_MACRO_14 As Short = 159
    Public Const CMD_MACRO_15 As Short = 160
    ''' <summary>
    ''' CMD_WORD_BOTTOM takes 161, right after CMD_MACRO_15 (160), so the first macro series has
    ''' exactly fifteen slots.
    ''' </summary>
    Public Const CMD_WORD_BOTTOM As Short = 161
    Public Const CMD_WORD_TOP As Short = 162
    Public Const CMD_COPY_WORD As Short = 163
    Public Const CMD_COPY_LINE As Short = 164
    Public Const CMD_SCROLL_LINK As Short = 165
    Public Const CMD_INDENT As Short = 166
    Public Const CMD_UNINDENT As Short = 167
    Public Const CMD_SHIFT_TAB As Short = 168
    Public Const CMD_SELECT_C_FUNC As Short = 169
    Public Const CMD_NEXT_FUNC As Short = 170
    Public Const CMD_PREV_FUNC As Short = 171
    Public Const CMD_REPEAT_COMMAND As Short = 172
    Public Const CMD_EXEC_MACRO As Short = 173
    Public Const CMD_FIND_DEFAULT_UP As Short = 174
    ''' <summary>
    ''' The _2 variants of exit-all and save-exit-all (175, 176) are far from their base codes 11
    ''' and 12. CMD_SAVE_ALL_2 (177) comes before CMD_SAVE_ALL (178).
    ''' </summary>
    Public Const CMD_EXIT_ALL_2 As Short = 175
    Public Const CMD_SAVEEXIT_ALL_2 As Short = 176
    Public Const CMD_SAVE_ALL_2 As Short = 177
    Public Const CMD_SAVE_ALL As Short = 178
    Public Const CMD_HIDEMARU_HELP As Short = 179
    Public Const CMD_SWITCH_READONLY As Short = 180
    Public Const CMD_NEXT_MARK As Short = 181
    ''' <summary>
    ''' Ctrl+Shift+Delete is 182, outside the Delete triple at 85 to 87, so the plus-0/1/2 modifier
    ''' rule gives no Ctrl+Shift code.
    ''' </summary>
    Public Const CMD_VK_DELETE_CTRL_SHIFT As Short = 182
    Public Const CMD_FIND_LINK As Short = 183
    Public Const CMD_FIND_UP_LINK As Short = 184
    Public Const CMD_GO_LEFTKAKKO As Short = 185
    Public Const CMD_GO_RIGHTKAKKO As Short = 186
    Public Const CMD_BROWSE_MODE As Short = 187
    Public Const CMD_HELP2 As Short = 188
    Public Const CMD_MACRO_HELP As Short = 189
    Public Const CMD_GO_SEARCH_START As Short = 190
    Public Const CMD_FIND_WORD As Short = 191
    ''' <summary>
    ''' The second roll commands (192, 193) are separate codes from CMD_ROLL_UP (27) and
    ''' CMD_ROLL_DOWN (28).
    ''' </summary>
    Public Const CMD_ROLL_UP2 As Short = 192
    Public Const CMD_ROLL_DOWN2 As Short = 193
    Public Const CMD_DELETE_WORD_ALL As Short = 194
    Public Const CMD_DELETE_WORD_FRONT As Short = 195
    Public Const CMD_GET_SEARCH As Short = 196
    Public Const CMD_HALF_NEXT_PAGE As Short = 197
    Public Const CMD_HALF_PREV_PAGE As Short = 198
    Public Const CMD_PRINT_BATCH As Short = 199
    Public Const CMD_WORD_RIGHT_SALNEN As Short = 200
    Public Const CMD_MACRO_SEPARATOR As Short = 201
    Public Const CMD_ALWAYS_TOP As Short = 202
    ''' <summary>
    ''' A second line-top and line-end pair sits here at 203 and 204. A third line-end variant,
    ''' CMD_GO_LINE_END3, is at 365, so three codes exist for line end.
    ''' </summary>
    Public Const CMD_GO_LINE_TOP2 As Short = 203
    Public Const CMD_GO_LINE_END2 As Short = 204
    ''' <summary>
    ''' Macro n, for n from 16 to 30, is 189 + n, so macro 20 is 209.
    ''' </summary>
    Public Const CMD_MACRO_16 As Short = 205
    Public Const CMD_MACRO_17 As Short = 206
    Public Const CMD_MACRO_18 As Short = 207
    Public Const CMD_MACRO_19 As Short = 208
    Public Const CMD_MACRO_20 As Short = 209
    Public Const CMD_MACRO_21 As Short = 210
    Public Const CMD_MACRO_22 As Short = 211
    Public Const CMD_MACRO_23 As Short = 212
    Public Const CMD_MACRO_24 As Short = 213
    Public Const CMD_MACRO_25 As Short = 214
    Public Const CMD_MACRO_26 As Short = 215
    Public Const CMD_MACRO_27 As Short = 216
    Public Const CMD_MACRO_28 As Short = 217
    Public Const CMD_MACRO_29 As Short = 218
    Public Const CMD_MACRO_30 As Short = 219
    ''' <summary>
    ''' CMD_GO_UPDATE_DOWN takes 220, right after CMD_MACRO_30 (219), so the second macro series
    ''' also holds exactly fifteen slots.
    ''' </summary>
    Public Const CMD_GO_UPDATE_DOWN As Short = 220
    Public Const CMD_GO_UPDATE_UP As Short = 221
    Public Const CMD_CLEAR_UPDATE As Short = 222
    Public Const CMD_CAPSLOCK_FORGOT As Short = 223
    Public Const CMD_SAVE_UPDATED_ALL As Short = 224
    Public Const CMD_SAVE_UPDATED_ALL_2 As Short = 225
    Public Const CMD_NEXT_HIDEMARU_ICON As Short = 226
    Public Const CMD_PREV_HIDEMARU_ICON As Short = 227
    Public Const CMD_REDRAW As Short = 228
    Public Const CMD_POP_PASTE As Short = 229
    Public Const CMD_SHOW_CLIPHIST As Short = 230
    Public Const CMD_SAVE_LF As Short = 231
    Public Const CMD_EXEC_COMMAND As Short = 232
    Public Const CMD_HELP3 As Short = 233
    ''' <summary>
    ''' From here the named macro codes step by ten. The macro codes in between are found by offset:
    ''' macro n, for n from 31 to 100, is 234 + (n - 31). So macro 45 is 244 + 4 = 248, and macro
    ''' 100 is 294 + 9 = 303.
    ''' </summary>
    Public Const CMD_MACRO_31 As Short = 234
    Public Const CMD_MACRO_41 As Short = 244
    Public Const CMD_MACRO_51 As Short = 254
    Public Const CMD_MACRO_61 As Short = 264
    Public Const CMD_MACRO_71 As Short = 274
    Public Const CMD_MACRO_81 As Short = 284
    ''' <summary>
    ''' Across all three macro series the code for macro n is 145 + n for n up to 15, 189 + n for 16
    ''' to 30, and 203 + n for 31 to 100. For example, macro 7 is 152, macro 25 is 214 and macro 60
    ''' is 263.
    ''' </summary>
    Public Const CMD_MACRO_91 As Short = 294
    ''' <summary>
    ''' This value, 304, follows the ten codes that start at CMD_MACRO_91. A lower value would
    ''' collide with the unnamed macro codes, which run up to 303.
    ''' </summary>
    Public Const CMD_DO_AUTOCOMP As Short = 304
    ''' <summary>
    ''' CMD_COPY_URL (305) sits between the last macro-related code and the encoding run.
    ''' </summary>
    Public Const CMD_COPY_URL As Short = 305
    ''' <summary>
    ''' The encoding and line-end codes run without gaps from 306 to 336, ending with the encoding
    ''' menu.
    ''' </summary>
    Public Const CMD_ENCODE_NULL As Short = 306
    ''' <summary>
    ''' Each encoding choice has its own code from 306 to 332, with CMD_ENCODE_NULL first at 306.
    ''' </summary>
    Public Const CMD_ENCODE_SJIS As Short = 307
    Public Const CMD_ENCODE_UNI As Short = 308
    Public Const CMD_ENCODE_JP_EUC As Short = 309
    Public Const CMD_ENCODE_JP_JIS As Short = 310
    Public Const CMD_ENCODE_UTF7 As Short = 311
    Public Const CMD_ENCODE_UTF8 As Short = 312
    Public Const CMD_ENCODE_UNI_BE As Short = 313
    Public Const CMD_ENCODE_EURO As Short = 314
    Public Const CMD_ENCODE_KANTAI As Short = 315
    Public Const CMD_ENCODE_HANTAI As Short = 316
    Public Const CMD_ENCODE_HANGEUL As Short = 317
    Public Const CMD_ENCODE_JOHAB As Short = 318
    Public Const CMD_ENCODE_EASTEUROPE As Short = 319
    Public Const CMD_ENCODE_BALTIC As Short = 320
    Public Const CMD_ENCODE_GREEK As Short = 321
    Public Const CMD_ENCODE_RUSSIAN As Short = 322
    Public Const CMD_ENCODE_SYMBOL As Short = 323
    Public Const CMD_ENCODE_TURKISH As Short = 324
    Public Const CMD_ENCODE_HEBREW As Short = 325
    Public Const CMD_ENCODE_ARABIC As Short = 326
    Public Const CMD_ENCODE_THAI As Short = 327
    Public Const CMD_ENCODE_VIETNAMESE As Short = 328
    Public Const CMD_ENCODE_MAC As Short = 329
    Public Const CMD_ENCODE_OEM As Short = 330
    Public Const CMD_ENCODE_DEFAULT As Short = 331
    Public Const CMD_ENCODE_BINARY As Short = 332
    ''' <summary>
    ''' The line-end choices 333 to 335 and the encoding menu 336 share the run with the encodings.
    ''' A range test from CMD_ENCODE_NULL to CMD_ENCODE_MENU therefore also matches them, and
    ''' testing encodings alone needs an upper bound of CMD_ENCODE_BINARY (332).
    ''' </summary>
    Public Const CMD_ENCODE_CRLF As Short = 333
    Public Const CMD_ENCODE_CR As Short = 334
    Public Const CMD_ENCODE_LF As Short = 335
    Public Const CMD_ENCODE_MENU As Short = 336
    ''' <summary>
    ''' CMD_TABEDITOR takes 337, right after CMD_ENCODE_MENU. A new encoding cannot be added to the
    ''' run without renumbering everything from here up.
    ''' </summary>
    Public Const CMD_TABEDITOR As Short = 337
    Public Const CMD_OUTLINE As Short = 338
    Public Const CMD_OUTLINE_SWITCH As Short = 339
    Public Const CMD_ICON_THISTAB As Short = 340
    Public Const CMD_TATEGAKI As Short = 341
    Public Const CMD_TABINDEPENDENT As Short = 342
    Public Const CMD_CLOSEINDEPENDENT As Short = 343
    Public Const CMD_FOUNDHILIGHT As Short = 344
    Public Const CMD_TOOLBAR As Short = 345
    Public Const CMD_STATUSBAR As Short = 346
    Public Const CMD_FUNCKEY As Short = 347
    Public Const CMD_SHOW_RULER As Short = 348
    Public Const CMD_DATETIME As Short = 349
    Public Const CMD_FORMFEED As Short = 350
    ''' <summary>
    ''' These four width conversions (351 to 354) are separate codes from CMD_TOHANKAKU (127) and
    ''' the two full-width conversions at 128 and 129.
    ''' </summary>
    Public Const CMD_TOHANKAKU_ALNUM As Short = 351
    Public Const CMD_TOZENKAKU_ALNUM As Short = 352
    Public Const CMD_TOHANKAKU_KATAONLY As Short = 353
    Public Const CMD_TOZENKAKU_KATAONLY As Short = 354
    Public Const CMD_RANGEEDIT_IN As Short = 355
    Public Const CMD_RANGEEDIT_OUT As Short = 356
    Public Const CMD_REGIST_NODIVWORD As Short = 357
    Public Const CMD_NEXT_COMPARE As Short = 358
    ''' <summary>
    ''' Next tab and previous tab are adjacent at 359 and 360. The close-other, close-left and
    ''' close-right tab commands follow at 361 to 363.
    ''' </summary>
    Public Const CMD_NEXT_TAB As Short = 359
    Public Const CMD_PREV_TAB As Short = 360
    Public Const CMD_TABEDIT_CLOSEOTHER As Short = 361
    Public Const CMD_TABEDIT_CLOSELEFT As Short = 362
    Public Const CMD_TABEDIT_CLOSERIGHT As Short = 363
    Public Const CMD_CONVMENU As Short = 364
    Public Const CMD_GO_LINE_END3 As Short = 365
    Public Const CMD_DANGUMI As Short = 366
    ''' <summary>
    ''' The folding commands run contiguously from 367 to 373, ending with CMD_SELECT_FOLDABLE.
    ''' </summary>
    Public Const CMD_FOLD As Short = 367
    Public Const CMD_UNFOLD As Short = 368
    Public Const CMD_NEXT_FOLDABLE As Short = 369
    Public Const CMD_PREV_FOLDABLE As Short = 370
    Public Const CMD_FOLD_ALL As Short = 371
    Public Const CMD_UNFOLD_ALL As Short = 372
    Public Const CMD_SELECT_FOLDABLE As Short = 373
    Public Const CMD_SHOW_TWIGBAR As Short = 374
    Public Const CMD_SHOW_OUTLINE_CURPOSBAR As Short = 375
    Public Const CMD_NEXT_OUTLINEITEM As Short = 376
    Public Const CMD_PREV_OUTLINEITEM As Short = 377
    Public Const CMD_SEARCHBOXTB As Short = 378
    Public Const CMD_SEARCHBOXTB_DUMMY As Short = 379
    Public Const CMD_ORIKAESHI_AUTO As Short = 380
    Public Const CMD_ORIKAESHI_FIX As Short = 381
    Public Const CMD_ORIKAESHI_MAX As Short = 382
    Public Const CMD_REFPASTE As Short = 383
    Public Const CMD_COLORMARKER As Short = 384
    Public Const CMD_GREP_REPLACE As Short = 385
    Public Const CMD_AUTOCOMP As Short = 386
    ''' <summary>
    ''' Decide n is 386 + n, so decide 3 is 389 and decide 9 is 395.
    ''' </summary>
    Public Const CMD_AUTOCOMP_DECIDE_1 As Short = 387
    Public Const CMD_AUTOCOMP_DECIDE_2 As Short = 388
    Public Const CMD_AUTOCOMP_DECIDE_3 As Short = 389
    Public Const CMD_AUTOCOMP_DECIDE_4 As Short = 390
    Public Const CMD_AUTOCOMP_DECIDE_5 As Short = 391
    Public Const CMD_AUTOCOMP_DECIDE_6 As Short = 392
    Public Const CMD_AUTOCOMP_DECIDE_7 As Short = 393
    Public Const CMD_AUTOCOMP_DECIDE_8 As Short = 394
    Public Const CMD_AUTOCOMP_DECIDE_9 As Short = 395
    ''' <summary>
    ''' This is the highest of the contiguous editor codes. Nothing is defined from 397 up to the
    ''' history base at 1024.
    ''' </summary>
    Public Const CMD_SYNC_OUTLINE As Short = 396

    '連続するコマンドIDのベース定数
    Public Const CMD_FILE_HIST As Short = 1024
    ''' <summary>
    ''' The path-history base leaves 512 codes, 1536 to 2047, before CMD_WINDOW_LIST_ITEM at 2048.
    ''' </summary>
    Public Const CMD_PATH_HIST As Short = 1536
    Public Const CMD_WINDOW_LIST_ITEM As Short = 2048
    ''' <summary>
    ''' These single codes start right after the window list slots, which end at 3071.
    ''' </summary>
    Public Const CMD_MACRO_MENU As Short = 3072
    Public Const CMD_MACRO_FOLDER As Short = 3073
    ''' <summary>
    ''' CMD_QUIT_FORCE (3074) is a different code from CMD_QUIT (133), so a handler for one does not
    ''' receive the other.
    ''' </summary>
    Public Const CMD_QUIT_FORCE As Short = 3074
    Public Const CMD_EXIT_MACRO As Short = 3075
    Public Const CMD_EXIT_ALL_MACRO As Short = 3076
    Public Const CMD_EXIT_ALL_MACRO_2 As Short = 3077

    '内部的なコマンドIDの定数
    Public Const CMD_INTERNAL_REOPEN As Short = 4096
    Public Const CMD_HIDEMARU_TXT As Short = 4097
    Public Const CMD_CLOSE_RESIDENT As Short = 4098
    Public Const CMD_REGBACKUP As Short = 4099

    'DalreLioの予約エリア
    Public Const CMD_DALRELIO_START As Short = CMD_DALRELIO_BACK
    Public Const CMD_DALRELIO_BACK As Short = 4100
    Public Const CMD_DALRELIO_NEXT As Short = 4101
    Public Const CMD_DALRELIO_SOURCEMODE As Short = 4102    'ソース編集モード切り替え
    Public Const CMD_DALRELIO_BROWSEMODE As Short = 4103    'ブラウズモード切り替え
    Public Const CMD_DALRELIO_OPENFTP As Short = 4104
    Public Const CMD_DALRELIO_SAVEASFTP As Short = 4105
    Public Const CMD_DALRELIO_OPENHTTP As Short = 4106
    ''' <summary>
    ''' Despite its name this code, 4107, lies inside the add-on's reserved block, so a range test
    ''' from CMD_DALRELIO_START to CMD_DALRELIO_END counts it as an add-on command.
    ''' </summary>
    Public Const CMD_OPEN_BY_SHELL_SELF As Short = 4107
    Public Const CMD_DALRELIO_DETAIL As Short = 4108
    Public Const CMD_DALRELIO_TOGGLEMODE As Short = 4109
    Public Const CMD_DALRELIO_HISTORY As Short = 4110
    Public Const CMD_DALRELIO_FAVORITE As Short = 4111
    Public Const CMD_DALRELIO_SAVELINK As Short = 4112
    Public Const CMD_DALRELIO_UPDATEADDRESS As Short = 4113
    Public Const CMD_DALRELIO_SIDEBAR As Short = 4114
    ''' <summary>
    ''' 4115 has no name, and the named add-on codes are 4100 to 4114 plus 4116. New add-on commands
    ''' can use 4115 or 4117 to 4198 and stay inside the block.
    ''' </summary>
    Public Const CMD_DALRELIO_SOURCEOFTHIS As Short = 4116
    ''' <summary>
    ''' The reserved add-on block spans 4100 to 4199 inclusive, one hundred codes.
    ''' </summary>
    Public Const CMD_DALRELIO_END As Short = 4199

    'HM独自に拡張する(仮想的な)コマンドの定数(5000から開始とする)
    'メニューバー(5000から5099)
    Public Const CMD_VIRTUAL_START As Short = 5000
    Public Const CMD_MENUBAR_START As Short = 5000
    Public Const CMD_MENUBAR_PULLDOWN As Short = 5000   'プルダウンメニュー操作(単に選択状態にするのみ)
    ''' <summary>
    ''' The top-level menus take 5001 to 5012 in a fixed order, from file to outline.
    ''' </summary>
    Public Const CMD_MENUBAR_FILE As Short = 5001
    Public Const CMD_MENUBAR_EDIT As Short = 5002
    Public Const CMD_MENUBAR_VIEW As Short = 5003
    Public Const CMD_MENUBAR_INSERT As Short = 5004
    Public Const CMD_MENUBAR_SEARCH As Short = 5005
    Public Const CMD_MENUBAR_TOOL As Short = 5006
    Public Const CMD_MENUBAR_WINDOW As Short = 5007
    Public Const CMD_MENUBAR_MACRO As Short = 5008
    Public Const CMD_MENUBAR_OTHER As Short = 5009
    Public Const CMD_MENUBAR_HELP As Short = 5010
    Public Const CMD_MENUBAR_CONV As Short = 5011
    Public Const CMD_MENUBAR_OUTLINE As Short = 5012
    ''' <summary>
    ''' The menubar block ends at 5099, though only 5000 to 5012 are named. New menubar items belong
    ''' between 5013 and 5099 so they stay inside the block.
    ''' </summary>
    Public Const CMD_MENUBAR_END As Short = 5099

    'サブメニュー(5100から5199)
    Public Const CMD_SUBMENU_START As Short = 5100
    ''' <summary>
    ''' CMD_SUBMENU_ENCODE shares 5100 with CMD_SUBMENU_START, so a test for the start value also
    ''' matches the encoding sub-menu.
    ''' </summary>
    Public Const CMD_SUBMENU_ENCODE As Short = 5100
    Public Const CMD_SUBMENU_WEB As Short = 5101
    Public Const CMD_SUBMENU_FILEHIST As Short = 5102
    Public Const CMD_SUBMENU_PATHHIST As Short = 5103
    Public Const CMD_SUBMENU_OTHERENCODE As Short = 5104
    ''' <summary>
    ''' 5105 and 5107 are unnamed gaps between the named sub-menus.
    ''' </summary>
    Public Const CMD_SUBMENU_CONV As Short = 5106
    Public Const CMD_SUBMENU_HILIGHT As Short = 5108
    ''' <summary>
    ''' Key menu n is 5108 + n, so key menu 1 is 5109 and key menu 8 is 5116.
    ''' </summary>
    Public Const CMD_SUBMENU_KEYMENU_1 As Short = 5109
    Public Const CMD_SUBMENU_KEYMENU_2 As Short = 5110
    Public Const CMD_SUBMENU_KEYMENU_3 As Short = 5111
    Public Const CMD_SUBMENU_KEYMENU_4 As Short = 5112
    Public Const CMD_SUBMENU_KEYMENU_5 As Short = 5113
    Public Const CMD_SUBMENU_KEYMENU_6 As Short = 5114
    Public Const CMD_SUBMENU_KEYMENU_7 As Short = 5115
    Public Const CMD_SUBMENU_KEYMENU_8 As Short = 5116
    Public Const CMD_SUBMENU_ORIKAESHI As Short = 5117
    Public Const CMD_SUBMENU_FOLDING As Short = 5118
    ''' <summary>
    ''' The named sub-menus run from 5100 to 5118, and the block reaches up to 5199.
    ''' </summary>
    Public Const CMD_SUBMENU_END As Short = 5199

    'メニュー挿入点(5200から5299)は、ユーザ登録以外のユーザ変更コマンドID用とする
    Public Const CMD_INSMENU_START As Short = 5200
    ''' <summary>
    ''' CMD_INSMENU_FILEHIST equals CMD_INSMENU_START (5200), in the same way the menubar and
    ''' sub-menu blocks share their first value.
    ''' </summary>
    Public Const CMD_INSMENU_FILEHIST As Short = 5200
    Public Const CMD_INSMENU_PATHHIST As Short = 5201
    ''' <summary>
    ''' Only one key-menu insertion point exists, at 5202, while the sub-menu block names eight key
    ''' menus.
    ''' </summary>
    Public Const CMD_INSMENU_KEYMENU_1 As Short = 5202
    Public Const CMD_INSMENU_WINDOWLIST As Short = 5203
    Public Const CMD_INSMENU_MACRO As Short = 5204
    Public Const CMD_INSMENU_CONV As Short = 5205
    Public Const CMD_INSMENU_END As Short = 5299
    ''' <summary>
    ''' This shares 5299 with CMD_INSMENU_END, so a test against either bound gives the same result.
    ''' </summary>
    Public Const CMD_VIRTUAL_END As Short = 5299

    'フィルターコマンド
    Public Const CMD_FILTER_START As Short = 6000
    Public Const CMD_FILTER_END As Short = 6999

    'ポップアップメニュー
    Public Const CMD_POPUP_START As Short = 7000
    ''' <summary>
    ''' The history popup items take 7001 to 7005. 7000 itself is only the block start and is not an
    ''' item.
    ''' </summary>
    Public Const CMDHIST_FAVORITE As Integer = 7001
    Public Const CMDHIST_DELETE As Integer = 7002
    Public Const CMDHIST_ENV As Integer = 7003
    Public Const CMDHIST_OPENBY As Integer = 7004
    Public Const CMDHIST_EXPLORER As Integer = 7005

    ''' <summary>
    ''' Command-bar items begin at 7101, leaving 7006 to 7100 unnamed after the history popup items.
    ''' </summary>
    Public Const CMDBAR_TOOLBAR As Integer = 7101
    Public Const CMDBAR_FLOAT As Integer = 7102
    Public Const CMDBAR_DETAIL As Integer = 7103
    Public Const CMDBAR_DESIGN As Integer = 7104
    Public Const CMDBAR_TABEDIT As Integer = 7105
    Public Const CMDBAR_TABDETAIL As Integer = 7106
    Public Const CMDBAR_FUNCKEY As Integer = 7107
    ''' <summary>
    ''' The function-key layouts for 8, 10 and 12 keys take 7108, 7109 and 7110. The key count is in
    ''' the name, not in the value.
    ''' </summary>
    Public Const CMDBAR_FUNC_8 As Integer = 7108
    Public Const CMDBAR_FUNC_10 As Integer = 7109
    Public Const CMDBAR_FUNC_12 As Integer = 7110
    Public Const CMDBAR_FLAT As Integer = 7111
    Public Const CMDBAR_STATUSBAR As Integer = 7112
    Public Const CMDBAR_DOCKING As Integer = 7113
    ''' <summary>
    ''' 7114 to 7118 are unnamed, so CMDBAR_SEARCH begins a new group at 7119.
    ''' </summary>
    Public Const CMDBAR_SEARCH As Integer = 7119
    Public Const CMDBAR_JUMP As Integer = 7120
    Public Const CMDBAR_SELECT As Integer = 7121
    Public Const CMDBAR_C_MODE As Integer = 7122
    Public Const CMDBAR_C_SORT As Integer = 7123
    Public Const CMDBAR_HILIGHT_MODE As Integer = 7124
    ''' <summary>
    ''' The highlight line codes are not contiguous: LINE1 and LINE2 are 7125 and 7126, but LINE3
    ''' and LINE4 are 7147 and 7148. The special codes split the same way, so line or special n
    ''' cannot be computed by offset.
    ''' </summary>
    Public Const CMDBAR_HILIGHT_LINE1 As Integer = 7125
    Public Const CMDBAR_HILIGHT_LINE2 As Integer = 7126
    Public Const CMDBAR_HILIGHT_SPECIAL1 As Integer = 7127
    Public Const CMDBAR_HILIGHT_SPECIAL2 As Integer = 7128
    Public Const CMDBAR_HILIGHT_LINK As Integer = 7129
    Public Const CMDBAR_HILIGHT_FILE As Integer = 7130
    Public Const CMDBAR_LEFT As Integer = 7131
    Public Const CMDBAR_RIGHT As Integer = 7132
    Public Const CMDBAR_TOP As Integer = 7133
    Public Const CMDBAR_BOTTOM As Integer = 7134
    Public Const CMDBAR_HILIGHT_CONFIG As Integer = 7140
    Public Const CMDBAR_CLOSEOUTLINE As Integer = 7141
    Public Const CMDBAR_COPY As Integer = 7142
    Public Const CMDBAR_CUT As Integer = 7143
    Public Const CMDBAR_PASTE As Integer = 7144
    Public Const CMDBAR_LINENO As Integer = 7145
    Public Const CMDBAR_C_PARAM As Integer = 7146
    Public Const CMDBAR_HILIGHT_LINE3 As Integer = 7147
    Public Const CMDBAR_HILIGHT_LINE4 As Integer = 7148
    Public Const CMDBAR_HILIGHT_SPECIAL3 As Integer = 7149
    Public Const CMDBAR_HILIGHT_SPECIAL4 As Integer = 7150
    Public Const CMDBAR_CFUNC_CONFIG As Integer = 7151
    Public Const CMDBAR_TREE_ORDER_MODE As Integer = 7152
    Public Const CMDBAR_TREE_SORT_MODE As Integer = 7153
    Public Const CMDBAR_MENUEDIT As Integer = 7159
    Public Const CMDBAR_TREE_OUTLOOK As Integer = 7160
    Public Const CMDBAR_TREE_FRAME As Integer = 7161
    ''' <summary>
    ''' 7162 and 7164 are unnamed gaps around CMDBAR_TREE_FOUNDCOLOR.
    ''' </summary>
    Public Const CMDBAR_TREE_FOUNDCOLOR As Integer = 7163
    Public Const CMDBAR_TREE_CONFIG As Integer = 7165
    Public Const CMDBAR_TREE_REFRESH As Integer = 7166
    Public Const CMDBAR_TREE_LVUP As Integer = 7167
    Public Const CMDBAR_TREE_LVDN As Integer = 7168
    Public Const CMDBAR_TREE_MVUP As Integer = 7169
    Public Const CMDBAR_TREE_MVDN As Integer = 7170
    Public Const CMDBAR_TREE_COPYTREE As Integer = 7171
    Public Const CMDBAR_TATEGAKI_YOKO As Integer = 7172
    Public Const CMDBAR_TATEGAKI_TATE As Integer = 7173
    Public Const CMDBAR_TATEGAKI_AUTO As Integer = 7174
    ''' <summary>
    ''' Tree level n is 7180 + n, and the all-levels code takes 7180 itself.
    ''' </summary>
    Public Const CMDBAR_TREE_LEVELALL As Integer = 7180
    Public Const CMDBAR_TREE_LEVEL1 As Integer = 7181
    Public Const CMDBAR_TREE_LEVEL2 As Integer = 7182
    Public Const CMDBAR_TREE_LEVEL3 As Integer = 7183
    Public Const CMDBAR_TREE_LEVEL4 As Integer = 7184
    ''' <summary>
    ''' The scroll and fast-move bar codes run from 7190 to 7193, after the tree level codes end at
    ''' 7184.
    ''' </summary>
    Public Const CMDBAR_SCROLL_LEFT As Integer = 7190
    Public Const CMDBAR_SCROLL_RIGHT As Integer = 7191
    Public Const CMDBAR_GOUP_FAST As Integer = 7192
    Public Const CMDBAR_GODN_FAST As Integer = 7193
    Public Const CMDBAR_OUTLINE_PANE As Integer = 7194
    Public Const CMDBAR_OUTLINE_CURPOSBAR As Integer = 7195
    Public Const CMDBAR_OUTLINE_CONFIG As Integer = 7196
    Public Const CMDBAR_OUTLINE_EXPANDPANE As Integer = 7197
    Public Const CMDBAR_FUNCKIND_C As Integer = 7198
    Public Const CMDBAR_FUNCKIND_VB As Integer = 7199
    ''' <summary>
    ''' The window-list bar codes run contiguously from 7200 to 7211.
    ''' </summary>
    Public Const CMDBAR_WINLIST As Integer = 7200
    Public Const CMDBAR_MINIMIZE As Integer = 7201
    Public Const CMDBAR_CLOSE As Integer = 7202
    Public Const CMDBAR_INDEPENDENT As Integer = 7203
    Public Const CMDBAR_CLOSELEFT As Integer = 7204
    Public Const CMDBAR_CLOSERIGHT As Integer = 7205
    Public Const CMDBAR_CLOSEOTHER As Integer = 7206
    Public Const CMDBAR_STATUSDETAIL As Integer = 7207
    Public Const CMDBAR_OPENBY As Integer = 7208
    Public Const CMDBAR_EXPLORER As Integer = 7209
    Public Const CMDBAR_HILIGHT_FOUNDITEM As Integer = 7210
    Public Const CMDBAR_TREE_SYNCEXPAND As Integer = 7211

    ''' <summary>
    ''' The folding bar codes start a new group at 7300. 7306 is unnamed, between the range-edit
    ''' config code and the twig-bar code.
    ''' </summary>
    Public Const CMDBAR_FOLD As Integer = 7300
    Public Const CMDBAR_UNFOLD As Integer = 7301
    Public Const CMDBAR_RANGEEDIT_IN As Integer = 7302
    Public Const CMDBAR_RANGEEDIT_OUT As Integer = 7303
    Public Const CMDBAR_FOLDING_CONFIG As Integer = 7304
    Public Const CMDBAR_RANGEEDIT_CONFIG As Integer = 7305
    Public Const CMDBAR_SHOW_TWIGBAR As Integer = 7307
    Public Const CMDBAR_SHOW_LINENO As Integer = 7308

    'この値を含めて、これより大きい値はユーザ定義コマンドとして利用される整数値である
    Public Const CMDBAR_TREE_INSERT_1 As Integer = 7350
    ''' <summary>
    ''' Tree insert items span 7350 to 7399, fifty codes. Insert n is 7349 + n, so insert 10 is 7359
    ''' and insert 50 is 7399.
    ''' </summary>
    Public Const CMDBAR_TREE_INSERT_MAX As Integer = 7399
    ''' <summary>
    ''' Tree add items follow at once and also hold fifty codes. Add n is 7399 + n, so add 1 is 7400
    ''' and add 50 is CMDBAR_TREE_ADD_MAX, 7449.
    ''' </summary>
    Public Const CMDBAR_TREE_ADD_1 As Integer = 7400
    Public Const CMDBAR_TREE_ADD_MAX As Integer = 7449

    ''' <summary>
    ''' The popup block ends at 7999. Since the tree add items end at 7449, the codes 7450 to 7999
    ''' are unassigned and still inside the block.
    ''' </summary>
    Public Const CMD_POPUP_END As Short = 7999

    ''' <summary>
    ''' 7999 is the highest code of all and equals CMD_POPUP_END. Any new code must stay at or below
    ''' this bound.
    ''' </summary>
    Public Const COMMANDCODE_MAX As Short = 7999

    'システムに依存したコマンドを実現するための標準トラップメッセージ定数
    'システム間で直接使用することはできないので、ブリッジを設ける必要がある
    Public Const WM_REARRANGE_WINDOW As Decimal = 1239
End Module
