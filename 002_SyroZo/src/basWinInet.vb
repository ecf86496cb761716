' Wraps System.Uri construction so that a URL string is parsed into its parts.
Option Explicit On

Imports System

Module basWinInet

  Public Function CrackURL(ByVal URL As String) As Uri
    ' ### ‰Šú’l ##################################################
    Dim uUri As New Uri(URL)

    Return uUri

  End Function

End Module 'basWinInet
