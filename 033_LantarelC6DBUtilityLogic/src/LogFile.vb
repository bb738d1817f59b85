' Keeps an append-mode ASCII text log open between StartLog and StopLog. The writer field is its
' only live state, so IsActive is true exactly while a writer is held, and WriteToLog and StopLog
' do nothing otherwise. StartLog must come first and may be called again to switch files; it
' closes the current file with an end banner. None of these methods lets an error escape; they
' keep the message in LogError instead.
Imports System.IO

Public Class LogFile
        ''' <summary>
        ''' Uses a 12-hour clock with an AM/PM designator, so 14:05:09 is written as 02:05:09
        ''' followed by the designator; the banners and each line's prefix use this format.
        ''' </summary>
        Private Const cDateFormatForLog As String = "yyyy-MM-dd hh:mm:ss tt"

    Private mFilename As String
    Private mErrorMsg As String
    Private mShowMS As Boolean
    Private mShowTStamp As Boolean

    Private mSW As StreamWriter  ' Nothing if not in operation

    Public ReadOnly Property IsActive As Boolean
        Get
            Return (Not mSW Is Nothing)
        End Get
    End Property

    Public ReadOnly Property FileName As String
        Get
            Return mFilename
        End Get
    End Property

    Public ReadOnly Property LogError As String
        Get
            Return mErrorMsg
        End Get
    End Property

    ''' <summary>
    ''' Returns False only when the file cannot be opened, leaving the log inactive with LogError
    ''' set; errors while writing the title frame are recorded but the result is still True.
    ''' </summary>
    Public Function StartLog(logFilename As String, Optional logTitle As String = Nothing, _
                                Optional showMilliseconds As Boolean = False, Optional showTimestamp As Boolean = True) As Boolean

        If (IsActive = True) Then
            StopLog()
        End If

        mFilename = logFilename
        mErrorMsg = Nothing
        mShowMS = showMilliseconds
        mShowTStamp = showTimestamp

        Try
            Me.mSW = New StreamWriter(FileName, True, System.Text.Encoding.ASCII)
        Catch ex As Exception
            mErrorMsg = "[DBUTILS-003] Can't create log file """ & FileName & """. " & ex.Message
            mSW = Nothing
            Return False
        End Try

        mSW.WriteLine("** START CeDAR log file  " & Format(Date.Now, cDateFormatForLog) & " **")

        If (Not (logTitle Is Nothing)) AndAlso logTitle.Length > 0 Then
            Dim maxLength As Integer
            Try
                Dim lines() As String = {logTitle, Format(Date.Now, "Long Date") & " " & Format(Date.Now, "Long Time"), "", _
                               "Log Filename: " & logFilename, "Machine Name: " & Environment.MachineName, "O/S: " & Environment.OSVersion.ToString}


                ' Find out longest line to construct frame
                For i As Integer = LBound(lines) To UBound(lines)
                    If (lines(i).Length > maxLength) Then maxLength = lines(i).Length
                Next

                ' The border is six characters wider than the longest line, matching each row's
                ' "** " and " **" plus padding; a 20-character longest line gives a border of 26
                ' asterisks.
                Me.WriteToLog(New String("*"c, maxLength + Len("**  **")))
                For i As Integer = LBound(lines) To UBound(lines)
                    Me.WriteToLog("** " & lines(i) & New String(" "c, (maxLength - Len(lines(i)))) & " **")
                Next
                Me.WriteToLog(New String("*"c, maxLength + Len("**  **")))
                ' With timestamps on, this writes a row holding only the stamp, and the flush
                ' pushes the whole header to disk.
                Me.WriteToLog(Nothing, True)   ' insert an extra blank line
            Catch ex As Exception
                mErrorMsg = "[DBUTILS-005] " & ex.Message
            End Try
        End If

        StartLog = True
    End Function

    Public Sub StopLog()
        If (Me.IsActive = False) Then Exit Sub
        Try
            mSW.WriteLine("** END CeDAR log file " & Format(Date.Now(), cDateFormatForLog) & " **")
        Catch ex As Exception
            mErrorMsg = "[DBUTILS-006] " & ex.Message
        Finally
            Try
                mSW.Close()
            Catch ex As Exception
                mErrorMsg = "[DBUTILS-006] " & ex.Message
            End Try
            ' Cleared even if Close failed, so IsActive turns False whatever happened.
            mSW = Nothing
        End Try

    End Sub

    Public Sub WriteToLog(strText As String, Optional blnForceFlushToDisk As Boolean = False)
        If (Me.IsActive = False) Then Exit Sub
        Try
            If (mShowMS = True) Then mSW.Write(Environment.TickCount.ToString.PadRight(13))
            If (mShowTStamp = True) Then
                mSW.Write(Format(DateTime.Now, cDateFormatForLog))
                mSW.Write("  ")
            End If

            mSW.WriteLine(strText)
            If (blnForceFlushToDisk = True) Then mSW.Flush()
        Catch ex As Exception
            mErrorMsg = "[DBUTILS-007] " & ex.Message
            ' A failed write ends logging, and later WriteToLog calls stay silent until StartLog
            ' is called again.
            StopLog()
        End Try
    End Sub
    End Class
