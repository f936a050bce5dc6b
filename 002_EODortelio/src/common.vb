Imports System.Data.OleDb

Public Module common
    Dim _con As System.Data.OleDb.OleDbConnection = Nothing

    Public Function GetUrlParts(sUrl As String) As String
        Dim objUri As System.Uri
        Dim sHost As String = ""

        Try
            If Len(sUrl) > 0 Then
                Dim bWithoutHttp As Boolean = False
                If Left(sUrl, Len("https://")) = "https://" Then bWithoutHttp = True
                If Left(sUrl, Len("http://")) = "http://" Then bWithoutHttp = True
                ' System.Uri rejects relative strings, so a bare host needs a scheme before
                ' parsing.
                If bWithoutHttp = False Then sUrl = "http://" & sUrl

                objUri = New System.Uri(sUrl)

                If objUri.ToString <> "" Then
                    sHost = objUri.Host

                    sHost = Replace(sHost, "https:", "")
                    sHost = Replace(sHost, "http:", "")

                    If Left(sHost, 4) = "www." Then
                        sHost = Right(sHost, Len(sHost) - 4)
                    End If

                End If
            Else
            End If

            Return sHost

        Catch ex As Exception
            ' A malformed address makes the Uri constructor throw, so the caller gets an empty
            ' string instead of an exception.
            Return sHost
        End Try

    End Function

    Public Function CleanAddress(sAddress As String) As String
        If sAddress = "" Then
            Return ""
        End If

        sAddress = Trim(sAddress)
        sAddress = Replace(sAddress, "http://", "")
        sAddress = Replace(sAddress, "https://", "")
        sAddress = Replace(sAddress, "www.", "")
        sAddress = Replace(sAddress, "ftp://", "")
        If Right(sAddress, 1) = "/" And Len(sAddress) > 1 Then
            sAddress = Left(sAddress, Len(sAddress) - 1)
        End If
        ' Doubling single quotes lets the value sit inside a single-quoted SQL literal. Cleaning
        ' an already cleaned value doubles them again.
        sAddress = Replace(sAddress, "'", "''")

        Return sAddress
    End Function
End Module
