Option Explicit On

''' <summary>
''' ToolStripComboBoxのキー制御を拡張したコントロールクラス
''' </summary>
Public Class ToolStripComboBoxEx
    Inherits ToolStripComboBox

    ''' <summary>
    ''' この要素で入力として処理する必要のある入力キーを判断します。
    ''' </summary>
    ''' <param name="keyData">処理するキーを指定する <see cref="Keys" />。</param>
    ''' <returns>キーが入力キーの場合は true。それ以外の場合は false。</returns>
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean

        ' 押されたキーの種類によって処理わけ
        If (keyData And Keys.Alt) <> Keys.Alt Then
            ' Arrow keys without Alt count as input keys, so the box handles them itself.
            ' Alt+arrow and all other keys keep the base behavior.
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                    ' 上下左右キーは入力キーとして処理
                    Return True
            End Select
        End If

        ' その他のキーは基底クラスに任せます
        Return MyBase.IsInputKey(keyData)

    End Function
End Class
