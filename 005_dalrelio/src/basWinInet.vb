' Wraps System.Uri to resolve a relative URL against a base and to parse a URL.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Module basWinInet
	
	Public pstrUserAgentName As String
	
	'相対パスから絶対パスを計算します
	'
	'Parameters:  BaseURL - ベースとなるURL。（http://www.somehost.com/）
	'             NewURL  - 相対パス。（/hoge/index.html）
	'
	'Return Values:  （http://www.somehost.com/hoge/index.html）
	'
	'History
	'------------------------------------------------------------------------
	'Date     Ver  Modify
	'1999.07.07  新規作成
	'2001.05.31  1.60  System.Uri使用に変更
	Public Function CombineUrl(ByVal BaseURL As String, ByVal NewURL As String) As String
		Dim sBaseUri As System.Uri
		Dim sNewUri As System.Uri
		
		'初期化
		sBaseUri = New System.Uri(BaseURL)
		' A relative NewURL is resolved against BaseURL, while an absolute NewURL replaces it. A
		' BaseURL that is not absolute makes the Uri constructor throw.
		sNewUri = New System.Uri(sBaseUri, NewURL)
		
		' FTP URLs are returned as given, through OriginalString, rather than in AbsoluteUri form.
		If LCase(sNewUri.Scheme) = "ftp" Then
			CombineUrl = sNewUri.OriginalString
		Else
			CombineUrl = sNewUri.AbsoluteUri
		End If
		
	End Function
	
	
	Public Function CrackURL(ByVal URL As String) As System.Uri
		Dim sUri As System.Uri
		
		'初期化
		sUri = New System.Uri(URL)
		
		CrackURL = sUri
		
	End Function
	
End Module
