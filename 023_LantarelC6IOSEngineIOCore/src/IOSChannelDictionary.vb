Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic
Imports System.Diagnostics.Debug

''' <summary>Dictionary of IOS Channels</summary>
Public Class IOSChannelDictionary
    Inherits SortedDictionary(Of Integer, IOSChannelCore)

#Region " Private Instance Fields "
    Protected mDictionaryLabel As String
#End Region

#Region " Constructor "
    ''' <summary>
    ''' Friend constructor: only this assembly creates channel dictionaries, and the label is
    ''' fixed here for the dictionary's life.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Friend Sub New(ByVal dictionaryLabel As String)
        MyBase.New()
        mDictionaryLabel = dictionaryLabel
    End Sub
#End Region

#Region " Public Properties "

    ''' <summary>Gets a descriptive label for the contents of this dictionary</summary>
    ''' <remarks>For example, a VMC dictionary.</remarks>
    Public ReadOnly Property DictionaryLabel() As String
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mDictionaryLabel
        End Get
    End Property

#End Region


#Region " Public Methods "

    ''' <summary>Do not call this method; it is not supported.</summary>
    ''' <param name="index">Index in channel dictionary.</param>
    <Obsolete("Do not call. Not supported.")> _
    Public Shadows Sub Clear(ByVal index As Integer)
        ' Debug.Assert is compiled only into debug builds, so in a release build this call
        ' returns without clearing anything.
        Assert(False, "[C6IOSCORE-0100] Clearing channel dictionary is not allowed.")
    End Sub

    ''' <summary>Do not call this method; it is not supported.</summary>
    ''' <param name="index">Index of channel in dictionary.</param>
    <Obsolete("Do not call. Not supported.")> _
    Public Shadows Sub Remove(ByVal index As Integer)
        ' This follows the same pattern as Clear: the assert fires only in debug builds, and
        ' no entry is removed in either build.
        Assert(False, "[C6IOSCORE-0101] Removing a channel instance is not allowed.")
    End Sub

#End Region

End Class
