' Holds one database backup status made of a state, an optional description and a permission flag.
' These are filled either by SetBackupState or from the first row of a data reader. Read failures
' are logged and mapped to ErrorOther.
Imports Lantarel.C6.Messages
Imports System.Data


Public Class DbBackupStatusSingle

#Region " Constructor "

    ''' <summary>Constructor for db backup status </summary>
    Public Sub New()
        MyBase.New()
        mBackupState = DbBackupStateEnum.Unknown
        mBackupStateDescription = Nothing
        ' Nothing means the permission was never read; a successfully read record always sets True
        ' or False.
        mPermissionOk = Nothing
    End Sub

#End Region

#Region " Private Data "

    Private mBackupState As DbBackupStateEnum
    Private mBackupStateDescription As String
    Private mPermissionOk As Boolean?

#End Region

#Region " Public Properties "

    Public ReadOnly Property BackupState As DbBackupStateEnum
        Get
            Return mBackupState
        End Get
    End Property

    Public ReadOnly Property BackupStateDescription As String
        Get
            ' With no stored text, the description falls back to the enum member name, e.g. state
            ' ErrorOther with no description returns "ErrorOther".
            If String.IsNullOrEmpty(mBackupStateDescription) Then
                Return [Enum].GetName(GetType(DbBackupStateEnum), BackupState)
            Else
                Return mBackupStateDescription
            End If
        End Get
    End Property

    Public ReadOnly Property PermissionOk As Boolean?
        Get
            Return mPermissionOk
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Omitting newDesc clears any earlier description, so BackupStateDescription reverts to the
    ''' enum name.
    ''' </summary>
    Public Sub SetBackupState(ByVal newValue As DbBackupStateEnum, Optional ByVal newDesc As String = Nothing)
        mBackupState = newValue
        mBackupStateDescription = newDesc
    End Sub

#End Region

#Region " Database Helper Methods "

    ''' <summary>
    ''' Expects column 0 as the integer state, column 1 as the description and column 2 as a
    ''' permission integer; only the first row is read.
    ''' </summary>
    Friend Sub LoadObjectFromCurrentRecord(ByVal dr As IDataReader)
        Try
            If dr.Read Then
                mBackupState = dr.GetInt32Safe(0).GetValueOrDefault
                mBackupStateDescription = dr.GetStringSafe(1)
                ' A null column becomes 0 and thus False; any nonzero value, e.g. 1 or -1, gives
                ' True.
                mPermissionOk = (dr.GetInt32Safe(2).GetValueOrDefault <> 0)
            Else
                RaiseMessage(SeverityLevel.Debug, "C6DBIL-0000", "Cannot get database backup status; no return values")
                mBackupState = DbBackupStateEnum.ErrorOther
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Debug, "C6DBIL-0000", "Cannot determine database backup status", ex)
            mBackupState = DbBackupStateEnum.ErrorOther
        End Try
    End Sub

#End Region

End Class
