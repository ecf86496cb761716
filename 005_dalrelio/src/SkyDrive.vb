''' <summary>
''' Holds the OAuth client settings for SkyDrive access; the scope is URL-encoded, with "%20"
''' between scopes.
''' </summary>
Module SkyDrive
	Public Const SD_CLIENTID As String = "YOUR_CLIENT_ID"
	Public Const SD_CLIENTSECRET As String = "----------------"											'非公開
	Public Const SD_REDIRECTURL As String = "https://redirect.example/_azureredirect/azureredirect.asp"
	Public Const SD_SCOPE As String = "offline_access%20Files.ReadWrite"
End Module
