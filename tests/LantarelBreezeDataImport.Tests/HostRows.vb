Imports System.Globalization

''' <summary>
''' Rows of the host stand-in's tables (one row a line, tab-separated Name=Value fields) that the
''' data import reads: daily calibrations (dailyqa) and linearity tests (cgalin).
''' </summary>
Friend Module HostRows

    Function Row(ByVal ParamArray fields As String()) As String
        Return String.Join(vbTab, fields)
    End Function

    Private Function Injection(ByVal level As String, ByVal at As Date, ByVal pid As Integer, ByVal cid As String, ByVal scale As String, ByVal gas As String,
                               ByVal span As String, ByVal online As String) As String
        Return Row(level & ".AffectedPID=" & pid, level & ".CalibrationPID=" & pid, level & ".ComponentID=" & cid, level & ".AnalyzerScale=" & scale,
                   level & ".GasLevel=" & gas, level & ".OnlineStatus=" & online, level & ".InstrumentSpan=" & span,
                   level & ".TStamp=" & at.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture),
                   level & ".InjectionEndTime=" & at.AddMinutes(If(level = "Zero", 5, 12)).ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' A dailyqa row: the zero (ending 5 minutes after at) and upscale (12 minutes after) injections
    ''' as {reference, measured}, with the upscale gas cylinder when a gas code is named.
    ''' </summary>
    Function DailyCal(ByVal id As Integer, ByVal at As Date, ByVal pid As Integer, ByVal cid As String, ByVal scale As String, ByVal span As String,
                      ByVal zero As String(), ByVal upscale As String(), ByVal gasCode As String,
                      Optional ByVal online As String = "ONLINE", Optional ByVal cylinderExpires As String = "2022-01-01") As String
        Return Row("ID=" & id, "Zero=1", Injection("Zero", at, pid, cid, scale, "ZERO", span, online), "Zero.ReferenceValue=" & zero(0), "Zero.MeasuredValue=" & zero(1),
                   "Upscale=1", Injection("Upscale", at, pid, cid, scale, "HIGH", span, online), "Upscale.ReferenceValue=" & upscale(0), "Upscale.MeasuredValue=" & upscale(1),
                   If(gasCode Is Nothing, "", Row("Upscale.CylinderID=CC" & cid, "Upscale.CylinderVendorID=V1", "Upscale.GasTypeCode=" & gasCode, "Upscale.CylinderExpirationDate=" & cylinderExpires)))
    End Function

    ''' <summary>
    ''' A cgalin row: a linearity of analyzer A01 on 15 Feb 2020, three injections at each of the low
    ''' (reference 50, measured 53), mid (250/252) and high (400/402) levels, or at the first
    ''' levelCount of them.
    ''' </summary>
    Function LinearityRow(ByVal pid As Integer, Optional ByVal levelCount As Integer = 3) As String
        Dim injections As New List(Of String)
        For Each level In {Tuple.Create("LOW", "50", "53"), Tuple.Create("MID", "250", "252"), Tuple.Create("HIGH", "400", "402")}.Take(levelCount)
            For run As Integer = 0 To 2
                Dim idx As Integer = injections.Count
                injections.Add(Row("Inj" & idx & "=1", "Inj" & idx & ".GasLevel=" & level.Item1,
                    "Inj" & idx & ".InjectionTime=2020-02-15T10:" & (10 + idx * 5).ToString("00") & ":00",
                    "Inj" & idx & ".ReferenceValue=" & level.Item2, "Inj" & idx & ".CEMSResponse=" & level.Item3))
            Next run
        Next level
        Return Row("ID=1", "CGALinPID=" & pid, "TStamp=2020-02-15T10:00:00", "ComponentID=A01", "AnalyzerScale=HIGH", "Reasons=QA", String.Join(vbTab, injections))
    End Function

End Module
