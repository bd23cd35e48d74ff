' This class writes a plain-text log through a StreamWriter, or opens an existing log through a
' StreamReader, and both directions share one file name and one open flag. A caller opens a file
' with OpenFile_ForWrite, writes the header, lines and error blocks, then calls
' CloseFile_ForWrite, which adds a footer; Dispose only closes the streams. A Collection serves as
' a call stack. Routines push their name on entry and pop it on exit, and WriteError prints
' whatever names are on it at that moment. In verbose mode, push and pop also write entry and exit
' markers.
Option Explicit On

Imports System
Imports System.Environment
Imports System.IO

Public Class clsLogFile
    Implements IDisposable

    ''' <summary>
    ''' The two streams have only one flag, tsIsOpen, between them, and closing either direction
    ''' clears that flag and the stored file name.
    ''' </summary>
    Private tsOut As System.IO.StreamWriter = Nothing
    Private tsIn As System.IO.StreamReader = Nothing

    Private tsIsOpen As Boolean = False
    Private mvarFileName As String = ""

    ''' <summary>
    ''' A VB Collection is 1-based and Add appends, so the item at index Count is the top of the
    ''' stack and For Each visits names from oldest to newest.
    ''' </summary>
    Private myCallStack As New Collection

    Private verboseMode As Boolean = False

    Public Property IsVerbose() As Boolean

        Get
            IsVerbose = verboseMode
        End Get
        Set(ByVal Value As Boolean)
            verboseMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes the footer only when the flag is set, but it clears the name and the flag either way.
    ''' It returns True unless writing or closing throws, and Finally sets tsOut to Nothing so that
    ''' later WriteLine calls return False.
    ''' </summary>
    Friend Function CloseFile_ForWrite() As Boolean
        Dim result As Boolean = False

        Try

            If tsIsOpen Then
                tsOut.WriteLine("")
                tsOut.WriteLine("")
                tsOut.WriteLine("!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!")
                tsOut.WriteLine("End of log file for: " & My.Application.Info.Title & _
                                ", Version: " & My.Application.Info.Version.ToString)
                tsOut.WriteLine(vbTab & "Date: " & Now.ToLongDateString())
                tsOut.WriteLine(vbTab & "Time: " & Now.ToLongTimeString())
                tsOut.WriteLine("!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!")
                tsOut.WriteLine("")
                tsOut.Close()
            End If
            mvarFileName = ""
            result = True

        Catch ex As Exception

        Finally
            tsIsOpen = False
            tsOut = Nothing
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Mirrors CloseFile_ForWrite for the reader. It returns False only if Close throws, and it
    ''' always drops tsIn and the flag.
    ''' </summary>
    Friend Function CloseFile_ForRead() As Boolean
        Dim result As Boolean = False

        Try
            If tsIsOpen Then
                tsIn.Close()
            End If
            mvarFileName = ""
            result = True

        Catch ex As Exception

        Finally

            tsIsOpen = False
            tsIn = Nothing

        End Try

        Return result

    End Function

    ''' <summary>
    ''' With no name given, it builds TEMP\Title_date_time.log. Colons in the long time are swapped
    ''' for "^", so a time such as 14:05:09 becomes 14^05^09 and the name stays legal on Windows.
    ''' </summary>
    Friend Function OpenFile_ForWrite(Optional ByVal fileName As String = "") As Boolean
        Dim result As Boolean = False


        Try
            If Len(fileName) = 0 Then
                Dim myDate As String
                Dim arrDateParts() As String
                ' The date is written as month/day/year separated by "/" whatever the current
                ' culture. A value like "3/7/YYYY" becomes "YYYY-03-07", which sorts by date.
                arrDateParts = Split(Now.ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture), "/")

                If Len(arrDateParts(0)) = 1 Then
                    arrDateParts(0) = "0" & arrDateParts(0)
                End If

                If Len(arrDateParts(1)) = 1 Then
                    arrDateParts(1) = "0" & arrDateParts(1)
                End If

                myDate = arrDateParts(2) & "-" & arrDateParts(0) & "-" & arrDateParts(1)

                Dim myTime As String
                myTime = Replace(Now.ToLongTimeString, ":", "^")

                mvarFileName = Environment.GetEnvironmentVariable("TEMP") & "\" & _
                                My.Application.Info.Title & "_" & myDate & "_" & myTime & ".log"
            Else
                mvarFileName = fileName
            End If

            ' Any file already at this path is removed, so the new log starts empty.
            If (File.Exists(mvarFileName)) Then
                File.Delete(mvarFileName)
            End If

            tsOut = New StreamWriter(mvarFileName)

            tsIsOpen = True
            result = True

        Catch ex As Exception
            tsOut = Nothing

        End Try

        Return result

    End Function

    ''' <summary>
    ''' The default name here carries no date or time, so it is not one of the names that
    ''' OpenFile_ForWrite generates. A missing file returns False without throwing.
    ''' </summary>
    Friend Function OpenFile_ForRead(Optional ByVal fileName As String = "") As Boolean

        Dim result As Boolean = False

        Try
            If Len(fileName) = 0 Then
                mvarFileName = Environment.GetEnvironmentVariable("TEMP") & "\" & My.Application.Info.Title & ".log"
            Else
                mvarFileName = fileName
            End If

            If (File.Exists(mvarFileName)) Then
                tsIn = New System.IO.StreamReader(mvarFileName)

                tsIsOpen = True
                result = True
            Else
                tsIn = Nothing
            End If

        Catch ex As Exception
            tsIn = Nothing

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Needs an open writer. If tsOut is Nothing, the NullReferenceException is caught and the
    ''' function returns False.
    ''' </summary>
    Public Function WriteHeader() As Boolean
        Dim result As Boolean = False
        Dim strVersion As String = My.Application.Info.Version.ToString

        Try

            tsOut.WriteLine("!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!")
            tsOut.WriteLine("Log file for: " & My.Application.Info.Title & _
                            ", Version: " & My.Application.Info.Version.ToString)
            tsOut.WriteLine(vbTab & "Name: " & mvarFileName)
            tsOut.WriteLine(vbTab & "Date: " & Now.ToLongDateString())
            tsOut.WriteLine(vbTab & "Time: " & Now.ToLongTimeString())
            tsOut.WriteLine(vbTab & "User: " & Environment.UserName)
            tsOut.WriteLine(vbTab & "Computer: " & My.Computer.Name)
            tsOut.WriteLine("!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!")
            tsOut.WriteLine("")
            tsOut.WriteLine("")

            tsOut.WriteLine("''''''''''''''''''''''''''''''''''''''''''''''''''''''''")
            tsOut.WriteLine("'''''''''''''''''' System Information ''''''''''''''''''")
            tsOut.WriteLine("''''''''''''''''''''''''''''''''''''''''''''''''''''''''")

            tsOut.WriteLine("Operating System: " & My.Computer.Info.OSFullName)
            tsOut.WriteLine("Physical Memory: " & My.Computer.Info.TotalPhysicalMemory.ToString)
            tsOut.WriteLine("Available Memory: " & My.Computer.Info.AvailablePhysicalMemory.ToString)

            tsOut.WriteLine("Number of Processors = " & System.Environment.GetEnvironmentVariable("NUMBER_OF_PROCESSORS"))
            tsOut.WriteLine("User Domain = " & System.Environment.GetEnvironmentVariable("USERDOMAIN"))
            tsOut.WriteLine("Temp Folder = " & System.Environment.GetEnvironmentVariable("TEMP"))
            tsOut.WriteLine("System Folder = " & System.Environment.GetEnvironmentVariable("SYSTEMROOT"))

            Dim path As String = System.Environment.GetEnvironmentVariable("PATH")

            ' PATH is split on ";", which writes each entry on its own tab-indented line.
            Dim pathEntries() As String = Split(path, ";")

            tsOut.WriteLine("Path:")

            Dim I As Integer

            For I = 0 To UBound(pathEntries)
                tsOut.WriteLine(vbTab & pathEntries(I))
            Next

            tsOut.WriteLine("''''''''''''''''''''''''''''''''''''''''''''''''''''''''")
            tsOut.WriteLine("")
            tsOut.WriteLine("")

            result = True

        Catch ex As Exception

        End Try


        Return result

    End Function

    ''' <summary>
    ''' Only writes a marker naming FileName into the current log; it opens and switches no stream
    ''' itself.
    ''' </summary>
    Public Function ChangeFile(ByVal FileName As String) As Boolean
        Dim result As Boolean = False

        Try
            tsOut.WriteLine("")

            tsOut.WriteLine("Opening New File: " & FileName)
            tsOut.WriteLine("")

            result = True

        Catch ex As Exception

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Checking for Nothing first lets callers log before opening or after closing and get False
    ''' back instead of an exception.
    ''' </summary>
    Public Function WriteLine(ByVal strLine As String) As Boolean
        Dim result As Boolean = False

        If tsOut Is Nothing Then
        Else

            Try
                tsOut.WriteLine(strLine)
                result = True

            Catch ex As Exception

            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' The call stack is printed oldest first, so the last line shows the routine that was running
    ''' when the error was reported.
    ''' </summary>
    Public Function WriteError(ByVal exMessage As String, Optional ByVal ClassName As String = "", Optional ByVal SubFuncName As String = "") As Boolean
        Dim result As Boolean = False
        Try

            tsOut.WriteLine("")
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("                          ERROR")
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("#########################################################")

            tsOut.WriteLine("")
            tsOut.WriteLine("Exception: " & exMessage)


            tsOut.WriteLine("Call Stack:")
            For Each strSub As String In myCallStack
                tsOut.WriteLine(vbTab & strSub)
            Next

            tsOut.WriteLine("")
            tsOut.WriteLine("")
            tsOut.WriteLine(Now.ToLongTimeString)
            tsOut.WriteLine("#########################################################")
            tsOut.WriteLine("")

            result = True
        Catch ex As Exception

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Pushes should be paired with CallStackPop on every exit path, or WriteError will list
    ''' routines that have already returned.
    ''' </summary>
    Public Sub CallStackPush(ByVal strName As String)
        myCallStack.Add(strName)

        If verboseMode Then
            WriteLine("")
            WriteLine("Routine Start ->> " & strName)
        End If
    End Sub

    ''' <summary>
    ''' Removes and returns the newest name: after pushing "A" and then "B", Pop returns "B" and
    ''' Count drops from 2 to 1. On an empty stack, Item(0) throws, so each pop needs a matching
    ''' earlier push.
    ''' </summary>
    Public Function CallStackPop() As String
        Dim strName As String

        strName = CStr(myCallStack.Item(myCallStack.Count))
        myCallStack.Remove(myCallStack.Count)

        If verboseMode Then
            WriteLine("Routine End ->> " & strName)
            WriteLine("")
        End If

        CallStackPop = strName
    End Function

    ''' <summary>
    ''' Same as CallStackPop without the removal; it throws when the stack is empty.
    ''' </summary>
    Public Function CallStackPeek() As String
        Dim strName As String

        strName = CStr(myCallStack.Item(myCallStack.Count))

        CallStackPeek = strName
    End Function

    Public Function CallStackCount() As Integer
        CallStackCount = myCallStack.Count
    End Function

    ''' <summary>
    ''' True after either OpenFile call succeeds, so it cannot tell a write log from a read log.
    ''' </summary>
    Public ReadOnly Property IsOpen() As Boolean
        Get
            IsOpen = tsIsOpen
        End Get

    End Property

    ''' <summary>
    ''' Closes the streams that are still open, so buffered lines reach the file, and drops the
    ''' references. It writes no footer.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The disposedValue guard makes repeated calls do nothing. Disposing is not consulted, so
        ' the streams are closed on either path.
        If Not Me.disposedValue Then
            If tsIn IsNot Nothing Then tsIn.Close()
            If tsOut IsNot Nothing Then tsOut.Close()

            tsIn = Nothing
            tsOut = Nothing

        End If

        Me.disposedValue = True
    End Sub

    Private disposedValue As Boolean = False

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Call Dispose(True)
        ' Cleanup has already run, so this tells the garbage collector not to finalize the object.
        GC.SuppressFinalize(Me)
    End Sub
End Class
