Imports System.IO

''' <summary>
''' cmd.exe, bcp and sqlcmd are not here. The jobs append their lines to a batch file that may
''' already exist, so a test puts a small shell prologue there first: when ShellOps runs the batch,
''' the prologue copies the whole file aside and exits 0, before any cmd line.
''' </summary>
Friend Module BatchCapture

    ''' <summary>batchPath is the path as the job builds it (with backslashes); the copy goes into
    ''' copyFolder, since the jobs delete their own folders. Returns the copy's path.</summary>
    Function SeedBatch(ByVal batchPath As String, ByVal copyFolder As String) As String
        Dim real As String = batchPath.Replace("\"c, "/"c)
        Dim copy As String = Path.Combine(copyFolder, Path.GetFileName(real) & ".seen")
        Directory.CreateDirectory(Path.GetDirectoryName(real))
        File.WriteAllText(real, "#!/bin/sh" & vbLf & "cp '" & real & "' '" & copy & "'" & vbLf & "exit 0" & vbLf)
        Process.Start("chmod", "+x """ & real & """").WaitForExit()
        Return copy
    End Function

    ''' <summary>The lines the job wrote, without the prologue.</summary>
    Function CapturedLines(ByVal copy As String) As String()
        Return File.ReadAllLines(copy).Skip(3).ToArray()
    End Function

End Module
