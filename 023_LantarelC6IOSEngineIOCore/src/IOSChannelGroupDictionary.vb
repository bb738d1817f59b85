Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic
Imports System.Diagnostics.Debug

''' <summary>Dictionary of channel groups</summary>
''' <remarks>When adding channel groups, hide the inherited methods.</remarks>
Public Class IOSChannelGroupDictionary
    Inherits SortedDictionary(Of String, IOSChannelGroup)

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>Adds a channel to the dictionary (hides the inherited version of the method)</summary>
    ''' <param name="key">Dictionary key</param>
    ''' <param name="value">Channel to add</param>
    <System.Diagnostics.DebuggerStepThrough()> _
    Friend Shadows Sub Add(ByVal key As String, ByVal value As IOSChannelGroup)
        ' Because this is Friend, code outside this assembly cannot add groups through this
        ' type. A duplicate key throws ArgumentException from SortedDictionary.
        MyBase.Add(key, value)
    End Sub

    ''' <summary>Removes a channel group from the dictionary (hides the inherited version of the method)</summary>
    ''' <param name="key">Dictionary key of channel group to remove</param>
    ''' <remarks>Used to remove unused VMC channel groups</remarks>
    <System.Diagnostics.DebuggerStepThrough()> _
    Friend Shadows Sub Remove(ByVal key As String)
        ' Removing a missing key is silently ignored, because the base method's Boolean result
        ' is discarded.
        MyBase.Remove(key)
    End Sub

End Class
