Option Explicit On
Option Strict On

Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.DataSubst
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain

  ''' <summary>
  ''' Structure to hold history data loaded from the official data store
  ''' </summary>
  Public Class HistoryData

#Region "Declarations"
    Private mLoader As HistoryDataLoader
    Private mSummaryData As Dictionary(Of String, HistorySummaryData)
    Private mDPAHistoryHourlyData As DPADictionary
    Private mMDAHistoryHourlyData As CDSMonitorDataArrayDictionary
#End Region


#Region "Construction"
    ''' <summary>
    ''' Loader reads from officialDataFolder; all three collections start empty.
    ''' </summary>
    Public Sub New(officialDataFolder As String)
      mLoader = New HistoryDataLoader(officialDataFolder)
      mDPAHistoryHourlyData = New DPADictionary()
      mMDAHistoryHourlyData = New CDSMonitorDataArrayDictionary()
      mSummaryData = New Dictionary(Of String, HistorySummaryData)()
    End Sub
#End Region

#Region "Properties"

    Public ReadOnly Property Loader() As HistoryDataLoader
      Get
        Return mLoader
      End Get
    End Property


    ''' <summary>
    ''' Returns the live dictionary, not a copy. The calculators look up prior-quarter totals here
    ''' with keys from HistorySummaryData.AssembleKey.
    ''' </summary>
    Public ReadOnly Property SummaryData() As Dictionary(Of String, HistorySummaryData)
      Get
        Return mSummaryData
      End Get
    End Property

    ''' <summary>
    ''' The collection of history data for DPA units
    ''' </summary>
    Public ReadOnly Property DPAHistoryHourlyData() As DPADictionary
      Get
        Return mDPAHistoryHourlyData
      End Get
    End Property

    ''' <summary>
    ''' The collection of history data for non-DPA units
    ''' </summary>
    Public ReadOnly Property MDAHistoryHourlyData() As CDSMonitorDataArrayDictionary
      Get
        Return mMDAHistoryHourlyData
      End Get
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Assemble the key under which history hourly data for a location and parameter is stored
    ''' </summary>
    Public Shared Function AssembleHourlyDataKey(oris As Integer, uspID As String, param As HistoryLoadableHourlyParameter, Optional fuelCode As String = Nothing) As String
      Dim key As String
      Dim paramString As String = param.ToString().ToUpper()
      ' The parameter name must contain an underscore: with none, IndexOf gives -1 and
      ' Substring(0, -1) throws. Only the first underscore splits the name, so any later ones stay
      ' in the second part.
      Dim underscorePos As Integer = paramString.IndexOf("_"c)
      If String.IsNullOrEmpty(fuelCode) Then
        ' ORIS is zero-padded to six digits. Example: oris 123, uspID CS1 and a parameter named
        ' Ab_Cd give hist:000123.CS1.AB.CD.
        key = String.Format("hist:{0:000000}.{1}.{2}.{3}", oris, uspID, paramString.Substring(0, underscorePos), paramString.Substring(underscorePos + 1))
      Else
        ' The fuel code goes in parentheses after the first part. With fuelCode G the example
        ' gives hist:000123.CS1.AB(G).CD.
        key = String.Format("hist:{0:000000}.{1}.{2}({3}).{4}", oris, uspID, paramString.Substring(0, underscorePos), fuelCode, paramString.Substring(underscorePos + 1))
      End If

      Return key


    End Function
#End Region


  End Class

End Namespace
