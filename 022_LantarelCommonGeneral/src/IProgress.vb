Namespace Lantarel.Common.General
    ''' <summary>
    ''' Describes a class that can report progress updates.
    ''' </summary>
    Public Interface IProgress
        ''' <summary>
        ''' Updates the progress indicator.
        ''' </summary>
        ''' <param name="currentProgress">Current progress value.</param>
        ''' <param name="maxProgress">Maximum progress value.</param>
        Sub UpdateProgress(ByVal currentProgress As Integer, _
         ByVal maxProgress As Integer)

        ''' <summary>
        ''' Updates the progress indicator.
        ''' </summary>
        ''' <param name="currentProgress">Current progress value.</param>
        ''' <param name="maxProgress">Maximum progress value.</param>
        ''' <param name="description">Description of progress.</param>
        Sub UpdateProgress(ByVal currentProgress As Integer, _
         ByVal maxProgress As Integer, _
         ByVal description As String)

        ''' <summary>
        ''' Report that the operation is complete.
        ''' </summary>
        Sub Done()
    End Interface
End Namespace
