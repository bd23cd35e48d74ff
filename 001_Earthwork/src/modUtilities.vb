Module modUtilities
    Const DBL_QUOTE As Integer = 34 '"

    ''' <summary>
    ''' Hands the string to the shell's default handler for that file or URL. It returns False
    ''' instead of throwing on any failure.
    ''' </summary>
    Friend Function OpenDefaultApplication(ByVal strStart As String) As Boolean
        OpenDefaultApplication = False
        Try
            Process.Start(strStart)
            OpenDefaultApplication = True
        Catch ex As Exception
            Exit Function
        End Try
    End Function

    Public Function OpenEmail(ByVal EmailAddress As String, Optional ByVal Subject As String = "", Optional ByVal Body As String = "") As Boolean

        OpenEmail = False

        Try
            Dim sCommandLine As String

            sCommandLine = EmailAddress
            ' The prefix is added only when it is missing, compared case-insensitively.
            If LCase$(Left$(sCommandLine, 7)) <> "mailto:" Then
                sCommandLine = "mailto:" & sCommandLine
            End If
            If Subject <> "" Then
                sCommandLine = sCommandLine & "?subject=" & Uri.EscapeDataString(Subject)
            End If
            If Body <> "" Then
                ' The body joins with "?" when there is no subject and "&" otherwise. For
                ' example, subject "S" and body "B" give "mailto:...?subject=S&body=B". Both are
                ' escaped, so "&", "#", spaces and line breaks stay inside their field.
                sCommandLine = sCommandLine & IIf(Subject = "", "?", "&") & "body=" & Uri.EscapeDataString(Body)
            End If
            Process.Start(sCommandLine)

            OpenEmail = True

        Catch ex As Exception
            Exit Function
        End Try

    End Function

    Public Sub AddCollectionItem(ByRef iCollection As Collection, ByVal iString As String)
        ' used to add items to collection and not raise error when item already exists
        Try
            ' The string is both item and key, so a repeated string keeps the first entry. Any
            ' other failure is also ignored.
            iCollection.Add(iString, iString)

        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Public Function DoesCollectionItemExist(ByVal iCollection As Collection, ByVal keyName As String) As Boolean

        Dim var As Object
        ' A missing key throws, which is reported as False.
        Try
            var = iCollection.Item(keyName)
            DoesCollectionItemExist = True
        Catch ex As Exception
            DoesCollectionItemExist = False
        Finally
            var = Nothing
        End Try

    End Function
    Public Function IsArrayDimensioned(ByVal inArray() As String) As Boolean

        Try
            ' An array that was never allocated makes UBound throw, giving False. An empty
            ' array (UBound -1, LBound 0) also gives False.
            IsArrayDimensioned = (UBound(inArray) >= LBound(inArray))
        Catch ex As Exception
            IsArrayDimensioned = False
        End Try

    End Function

End Module
