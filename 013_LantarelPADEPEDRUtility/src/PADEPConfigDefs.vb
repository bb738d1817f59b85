Imports System.Math
Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge

Public Module PADEPConfigDefs

  ''' <summary>
  ''' Converts one raw configuration record into a PADEPConfigItem. Returns Nothing, after raising
  ''' a message, on a null argument, an unknown type or a parse failure, so callers must check the
  ''' result.
  ''' </summary>
  Public Function PADEPConfigItemFromWrapper(di As DIWrapper, rec As PADEPRecordWrapper) As PADEPConfigItem
    If di Is Nothing Or rec Is Nothing Then
      RaiseMessage(SeverityLevel.Unexpected, "PADEP-0065", "Unable to convert PADEPRecordWrapper.")
      Return Nothing
    Else

      Dim pceRec As New PADEPConfigItem
      Dim sTyp$ = ""
      sTyp = rec.RecordType.Trim.ToUpper
      ' Enum names are matched case-sensitively against the upper-cased text, so 'e2' matches E2
      ' but 'unknown' becomes 'UNKNOWN' and never matches Unknown. Any new member needs an
      ' all-uppercase name and its own parser case below.
      If System.Enum.IsDefined(GetType(PADEPConfigItem.ConfigRecordTypeEnum), sTyp) Then
        pceRec.mRecordType = CType(System.Enum.Parse(GetType(PADEPConfigItem.ConfigRecordTypeEnum),
                                                     sTyp),
                                   PADEPConfigItem.ConfigRecordTypeEnum)
      Else
        RaiseMessage(SeverityLevel.Problem,
                     "PADEP-0066",
                     String.Format("Unknown PADEP Record Type '{0}'.", sTyp))
        Return Nothing
      End If

      'split the source text on semicolons
      Dim fields() As String
      ' Fields are positional, so empty fields between semicolons keep later fields in place.
      ' Example: 'A;12;B;;;;DA' puts DA in field 6.
      fields = Split(rec.SourceText,
                   ";")

      'do individual parsing here
      Select Case pceRec.mRecordType
        Case PADEPConfigItem.ConfigRecordTypeEnum.E2
          If Not ParseEntries_E2(di, fields, pceRec) Then pceRec = Nothing
        Case PADEPConfigItem.ConfigRecordTypeEnum.G
          If Not ParseEntries_G(di, fields, pceRec) Then pceRec = Nothing
        Case PADEPConfigItem.ConfigRecordTypeEnum.L
          If Not ParseEntries_L(di, fields, pceRec) Then pceRec = Nothing
        Case PADEPConfigItem.ConfigRecordTypeEnum.O
          If Not ParseEntries_O(di, fields, pceRec) Then pceRec = Nothing
        ' E records are still parsed and kept after the Info message.
        Case PADEPConfigItem.ConfigRecordTypeEnum.E 'left to legacy
          RaiseMessage(SeverityLevel.Info, "PADEP-0067", "Record Type E has been outdated.")
          If Not ParseEntries_E(di, fields, pceRec) Then pceRec = Nothing
        ' Catches enum members that passed the name check but have no parser.
        Case Else
          RaiseMessage(SeverityLevel.Problem,
                       "PADEP-0068",
                       String.Format("Unhandled record type '{0}' found.", pceRec.mRecordType.ToString))
          Return Nothing
      End Select

      ' Parsers may have filled part of pceRec before failing. Setting it to Nothing above
      ' discards that partial record.
      If pceRec Is Nothing Then
        RaiseMessage(SeverityLevel.Problem,
                     "PADEP-0069",
                     "Error in parsing SourceText field.",
                     {"SourceText=" & rec.SourceText})
        Return Nothing

        'success
      ElseIf Not String.IsNullOrEmpty(rec.Description) Then
        pceRec.mDescription = rec.Description
      ElseIf pceRec.mPID Then
        pceRec.mDescription = di.Param_Name(pceRec.mPID)
      End If

      ' The raw record is kept with the parsed item.
      pceRec.mConfigRecord = rec
      Return pceRec

    End If
  End Function

  ''' <summary>
  ''' Parses an E2 record of up to seven fields; only the first three are required. Optional
  ''' fields default to: MC PID = Ps PID, MCOnline False, VR PID 0, and MODC by the rule at the
  ''' end.
  ''' </summary>
  Private Function ParseEntries_E2(di As DIWrapper, entries() As String, parec As PADEPConfigItem) As Boolean
    Dim cntx As Integer = entries.Length
    Dim src$ = ""
    Dim PID%
    'PID:ID:PCPID[:MCPID:MCOnline:ValRepPID:MODCDetermination]
    'basic ni => ni_MCPID => (MCONLINE or n/a) => ValRepPID => ModCalcDet

    If cntx < 3 Then 'entry not long enough; must at least have the first three items filled
      RaiseMessage(SeverityLevel.Problem, "PADEP-0070", "Unable to parse E2 Record.")
      Return False
    End If

    'Ps PID <0> - the PID to accumulate
    src = entries(0).Trim
    PID = PIDFunctions.StrToPID(src, True)
    ' StrToPID returning 0 is treated as a parse failure, so zero is never accepted as a Ps, PC,
    ' MC, VR or MODC PID.
    If PID = 0 Then
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0071",
                   String.Format("Error in parsing '{0}' to PID.", src))
      Return False
    ElseIf Not di.Param_DoesExist(PID) Then
      RaiseMessage(SeverityLevel.Problem, "PADEP-0072", String.Format("PID {0} not found.", src))
      Return False
    End If

    parec.mPID = PID

    'ni  <1> - allows only one occurrence of the PID
    src = entries(1).Trim
    ' The ID must fit in an Integer even though mID is a Long. EmissionResultIDCode later
    ' narrows it with CInt, so it cannot overflow. The PID variable is reused as scratch here
    ' after mPID has already been stored.
    If Integer.TryParse(src, PID) Then
      parec.mID = CLng(src)
    Else
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0073",
                   String.Format("'{0}' is not a valid ID.", src))
      Return False
    End If

    'PCode PID [-]<2> - Process Code associated with the Ps PID generally obtained from reference tables in
    'the DEP database or the certificate provided by the PADEP monitor installer.
    src = entries(2).Trim
    PID = PIDFunctions.StrToPID(src, True)
    If PID = 0 Then
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0074",
                   String.Format("Error in parsing '{0}' to PID.", src))
      Return False
    ElseIf Not di.Param_DoesExist(PID) Then
      RaiseMessage(SeverityLevel.Problem, "PADEP-0075", String.Format("PID {0} not found.", src))
      Return False
    Else
      parec.mPCPID = PID
    End If

    'MCode PID[-]<3> - Monitor Code associated with the Ps PID generally obtained from reference tables in the DEP database or the certificate provided by the PADEP monitor installer.
    If entries.Length > 3 Then src = entries(3).Trim Else src = ""
    If Not String.IsNullOrEmpty(src) Then
      PID = PIDFunctions.StrToPID(src, True)
      If PID = 0 Then
        RaiseMessage(SeverityLevel.Problem,
                     "PADEP-0076",
                     String.Format("Error in parsing '{0}' to PID.", src))
        Return False
      ElseIf Not di.Param_DoesExist(PID) Then
        RaiseMessage(SeverityLevel.Problem,
                     "PADEP-0077",
                     String.Format("PID {0} not found.", src))
        Return False
      Else
        parec.mMCPID = PID
      End If
    Else
      ' A blank or missing MC field means the Ps PID is its own monitor code. The MODC rule
      ' below relies on that equality.
      parec.mMCPID = parec.mPID
    End If

    'On/Off MC <4> - MCONLINE:Set to 'MCONLINE' if the monitor code (MCode PID) is the NOXCON and the SO2CON is also configured. Monitor Code (MCode PID) will not be the NoxCon or the SO2Con if those parameters are marked E on the COMS Doc.
    'handled as default blank=false
    If entries.Length > 4 Then src = entries(4).Trim.ToUpper Else src = ""
    ' Matching is case-insensitive because of the ToUpper above. Any non-blank value other than
    ' MCONLINE rejects the whole record.
    If String.IsNullOrEmpty(src) Then
      parec.mMCOnOrOff = False
    ElseIf src = "MCONLINE" Then
      parec.mMCOnOrOff = True
    Else
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0078",
                   String.Format("Invalid entry '{0}' found.", src))
      Return False
    End If

    'ValRepPid PID[-]<5> - Allows an alternative PID to be substituted as the population of values for an opacity (ambient, background, etc) occurrence (DEP Code 892). This is common for Borough monitors.
    'If the ValRepPID is populated in the Configuration Record, then Ps PID value will be deleted, and the ValRepPid value will be substituted as the opacity occurrence data.
    If entries.Length > 5 Then src = entries(5).Trim Else src = ""
    If Not String.IsNullOrEmpty(src) Then
      PID = PIDFunctions.StrToPID(src, True)
      If PID = 0 Then
        RaiseMessage(SeverityLevel.Problem,
                     "PADEP-0079",
                     String.Format("Error in parsing '{0}' to PID.", src))
        Return False
      ElseIf Not di.Param_DoesExist(PID) Then
        RaiseMessage(SeverityLevel.Problem,
                     "PADEP-0080",
                     String.Format("PID {0} not found.", src))
        Return False
      Else
        parec.mValueReplacementPID = PID
      End If
    Else
      ' Zero means no replacement. PIDsToLoad_DPAs only adds a nonzero VR PID.
      parec.mValueReplacementPID = 0
    End If

    'ModCalc Determination <6> - Useful for defining the MA MODC value on monitors and parameters. Enter 'NV' to force 'NoMODCValue'. Enter 'DA' to let the system ultimately determine if it is 'NoModcValue' or a value per DA. Enter a PID to reference its MCode 'whose DA will determine what displays as the MODC value (NoMODCValue, -9 or a value determined per 40 CFR Part 60 Appendix G.)
    If entries.Length > 6 Then
      src = entries(6).Trim.ToUpper
      ' NV and DA are case-insensitive and both take the MODC PID from the MC PID. Any other
      ' non-blank text must be an existing PID.
      Select Case src
        Case "NV"
          parec.mMODCDetermination = MCPCConversions.MODCDeterminationEnum.NV
          parec.mMODCPID = parec.mMCPID
        Case "DA"
          parec.mMODCDetermination = MCPCConversions.MODCDeterminationEnum.DA
          parec.mMODCPID = parec.mMCPID
        Case Else 'check for new PID
          If Not String.IsNullOrEmpty(src) Then
            PID = PIDFunctions.StrToPID(src, True)
            If PID = 0 Then
              RaiseMessage(SeverityLevel.Problem,
                           "PADEP-0081",
                           String.Format("Error in parsing '{0}' to PID.", src))
              Return False
            End If

            If Not di.Param_DoesExist(PID) Then
              RaiseMessage(SeverityLevel.Problem,
                           "PADEP-0082",
                           String.Format("PID {0} not found.", src))
              Return False
            End If

            parec.mMODCDetermination = MCPCConversions.MODCDeterminationEnum.FromPID
            parec.mMODCPID = PID
          ElseIf parec.PID = parec.mMCPID Then
            parec.mMODCDetermination = MCPCConversions.MODCDeterminationEnum.NV
            parec.mMODCPID = parec.mMCPID
          Else
            parec.mMODCDetermination = MCPCConversions.MODCDeterminationEnum.FromPID
            parec.mMODCPID = parec.mPID
          End If
      End Select

    ElseIf parec.PID = parec.mMCPID Then
      parec.mMODCDetermination = MCPCConversions.MODCDeterminationEnum.NV
      parec.mMODCPID = parec.mMCPID
    Else
      parec.mMODCDetermination = MCPCConversions.MODCDeterminationEnum.FromPID
      parec.mMODCPID = parec.mPID
    End If

    'l1m
    parec.m1MinPID = 0

    'occ (no auto-fail)
    parec.mOccPID = 0

    Return True
  End Function

  ''' <summary>
  ''' Parses the legacy E record: Ps PID, ID, PC PID, then either an MC PID in field 3 or a MODC
  ''' PID in field 4. MCOnline and VR PID are always defaulted.
  ''' </summary>
  Private Function ParseEntries_E(di As DIWrapper, entries() As String, parec As PADEPConfigItem) As Boolean
    Dim cntx As Integer = entries.Length
    Dim src$ = ""
    Dim PID%

    'F2|Ps PID<0> [:] <1>[:]<2>[:]<3>[:]<4>
    ':PCode PID<2>:MCode PID<3>:MODC PID<4>
    'basic ni => ni_PcPID => ni_McPID[:McModcPID]

    If cntx < 3 Then 'entry not long enough; must at least have the first three items filled
      RaiseMessage(SeverityLevel.Problem, "PADEP-0083", "Unable to parse E Record.")
      Return False
    End If

    'Ps PID <0> - the PID to accumulate
    src = entries(0).Trim
    PID = PIDFunctions.StrToPID(src, True)
    If PID = 0 Then
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0084",
                   String.Format("Error in parsing '{0}' to PID.", src))
      Return False
    ElseIf Not di.Param_DoesExist(PID) Then
      RaiseMessage(SeverityLevel.Problem, "PADEP-0085", String.Format("PID {0} not found.", src))
      Return False
    End If

    parec.mPID = PID

    'ni  <1> - allows only one occurrence of the PID
    src = entries(1).Trim
    If Integer.TryParse(src, PID) Then
      parec.mID = CLng(src)
    Else
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0086",
                   String.Format("'{0}' is not a valid ID.", src))
      Return False
    End If

    'PCode PID[-]<2> - Process Code associated with the Ps PID generally obtained from reference tables in the DEP database or the certificate provided by the PADEP monitor installer.
    src = entries(2).Trim
    PID = PIDFunctions.StrToPID(src, True)
    If PID = 0 Then
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0087",
                   String.Format("Error in parsing '{0}' to PID.", src))
      Return False
    ElseIf Not di.Param_DoesExist(PID) Then
      RaiseMessage(SeverityLevel.Problem, "PADEP-0088", String.Format("PID {0} not found.", src))
      Return False
    Else
      parec.mPCPID = PID
    End If

    ' With exactly four fields and field 3 blank, neither inner branch runs. The MC and MODC
    ' PIDs then stay zero and MODCDetermination keeps its default.
    If cntx > 3 Then
      'MCode PID[-]<3> - Monitor Code associated with the Ps PID generally obtained from reference tables in the DEP database or the certificate provided by the PADEP monitor installer.
      src = entries(3).Trim
      ' A non-blank field 3 wins and field 4 is then ignored. The MODC value comes from the Ps
      ' PID.
      If Not String.IsNullOrEmpty(src) Then
        PID = PIDFunctions.StrToPID(src, True)
        If PID = 0 Then
          RaiseMessage(SeverityLevel.Problem,
                       "PADEP-0089",
                       String.Format("Error in parsing '{0}' to PID.", src))
          Return False
        End If

        If Not di.Param_DoesExist(PID) Then
          RaiseMessage(SeverityLevel.Problem,
                       "PADEP-0090",
                       String.Format("PID {0} not found.", src))
          Return False
        End If

        parec.mMCPID = PID
        parec.mMODCPID = parec.mPID
        parec.mMODCDetermination = MCPCConversions.MODCDeterminationEnum.FromPID

      ElseIf cntx > 4 Then
        'MODC PID[-] <4>field. In the case of emission PIDs that are in a monitor alarm (like dry ups), the MODCPID can be used to characterize the dry up MA event as a specific MA event. For example, a 364 Unverified Data can be associated by assigning an appropriately coded MODCPID to the Ps PID of the emission parameter.
        src = entries(4).Trim
        PID = PIDFunctions.StrToPID(src, True)
        If PID = 0 Then
          RaiseMessage(SeverityLevel.Problem,
                       "PADEP-0091",
                       String.Format("Error in parsing '{0}' to PID.", src))
          Return False
        End If

        If Not di.Param_DoesExist(PID) Then
          RaiseMessage(SeverityLevel.Problem,
                       "PADEP-0092",
                       String.Format("PID {0} not found.", src))
          Return False
        End If

        parec.mMCPID = parec.mPID
        parec.mMODCPID = PID
        parec.mMODCDetermination = MCPCConversions.MODCDeterminationEnum.FromPID
      End If
    Else
      parec.mMCPID = parec.mPID
      parec.mMODCPID = parec.mPID
      parec.mMODCDetermination = MCPCConversions.MODCDeterminationEnum.NV
    End If

    'all these handled as defaults
    'l1m
    parec.m1MinPID = 0
    parec.mMCOnOrOff = False
    'occ (no auto-fail)
    parec.mOccPID = 0
    parec.mValueReplacementPID = 0

    Return True
  End Function

  ''' <summary>
  ''' Parses an L record: only the Ps PID and the analyzer ID are read. Every other field is
  ''' zeroed, so QA loading uses the Ps PID alone.
  ''' </summary>
  Private Function ParseEntries_L(di As DIWrapper, entries() As String, parec As PADEPConfigItem) As Boolean
    Dim src As String = ""
    Dim PID As Integer

    'Ps PID<0> : ID<1>
    If entries.Length < 2 Then 'entry not long enough; must at least have the first two items filled
      RaiseMessage(SeverityLevel.Problem, "PADEP-0093", "Unable to parse L Record.")
      Return False
    End If

    'Ps PID <0>
    src = entries(0).Trim
    PID = PIDFunctions.StrToPID(src, True)
    If PID = 0 Then
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0094",
                   String.Format("Error in parsing '{0}' to PID", src))
      Return False
    ElseIf Not di.Param_DoesExist(PID) Then
      RaiseMessage(SeverityLevel.Problem, "PADEP-0095", String.Format("PID {0} not found.", src))
      Return False
    End If

    parec.mPID = PID

    src = entries(1).Trim
    Dim lid&
    ' L IDs are parsed as Long, unlike E, E2, G and O. AnalyzerIDCode returns the full Long, so
    ' analyzer IDs beyond the Integer range are accepted.
    If Long.TryParse(src, lid) Then
      parec.mID = lid
    Else
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0096",
                   String.Format("'{0}' is not a valid ID.", src))
      Return False
    End If

    'I1M PID
    'TL Occur

    'all these handled as defaults
    parec.m1MinPID = 0
    parec.mMCPID = 0
    parec.mPCPID = 0
    parec.mMCOnOrOff = False
    parec.mMODCDetermination = MCPCConversions.MODCDeterminationEnum.FromPID 'system ultimately determines NV or DA from PID #
    parec.mMODCPID = 0
    parec.mOccPID = 0
    parec.mValueReplacementPID = 0

    Return True
  End Function

  ''' <summary>
  ''' Parses the G facility record: Ps PID and DEP Facility ID. Other fields are zeroed; the ID is
  ''' read back through DEPFacilityIDCode.
  ''' </summary>
  Private Function ParseEntries_G(di As DIWrapper, entries() As String, parec As PADEPConfigItem) As Boolean
    Dim src As String = ""
    Dim PID As Integer

    'F1|HIG PID<0>:ID<1>
    If entries.Length < 2 Then 'entry not long enough; must at least have the first two items filled
      RaiseMessage(SeverityLevel.Problem, "PADEP-0100", "Unable to parse G Record.")
      Return False
    End If

    'Ps PID <0> - the PID to be monitored for Linearity Audits under this DEP Facility ID code
    src = entries(0).Trim
    PID = PIDFunctions.StrToPID(src, True)
    If PID = 0 Then
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0101",
                   String.Format("Error in parsing '{0}' to PID.", src))
      Return False
    ElseIf Not di.Param_DoesExist(PID) Then
      RaiseMessage(SeverityLevel.Problem, "PADEP-0102", String.Format("PID {0} not found.", src))
      Return False
    Else
      parec.mPID = PID
    End If

    'DEP Facility ID Code (ID) <1> - Facility Interest ID Code assigned by the DEP. Will be part of the 'Cxx' Certificate
    src = entries(1).Trim
    If Integer.TryParse(src, PID) Then
      parec.mID = CLng(src)
    Else
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0103",
                   String.Format("'{0}' is not a valid ID.", src))
      Return False
    End If

    'handle as default values
    'DEP Code PID - <2> - PADEP DEP Code Reference Table (Dxx), every environmental monitoring code is identified by a unique 9 digit code number. For EDR Validation use, the first 4 digits only need to be entered. For example, the DEP Code for Declaration is 4080 0003 = 4080. If the full 9 digit DEP Code is put into a task, EDRs will not validate
    'Monitor Code (MC PID) - <3>
    'Process Code (PC PID) - <4>
    'Monitor On/Off - <5>
    'Suspect Data - <6>
    'MODC - or - MODCPID <7>
    'Occurrence <8>
    'VR <9>

    'set all these as invalid/default
    parec.m1MinPID = 0
    parec.mMCPID = 0
    parec.mPCPID = 0
    parec.mMCOnOrOff = False
    parec.mMODCDetermination = MCPCConversions.MODCDeterminationEnum.FromPID
    parec.mMODCPID = 0
    parec.mOccPID = 0
    parec.mValueReplacementPID = 0

    Return True
  End Function

  ''' <summary>
  ''' Parses an O record. All five fields are required and each PID must exist. MC and MODC PIDs
  ''' are always the Ps PID with NV.
  ''' </summary>
  Private Function ParseEntries_O(di As DIWrapper, entries() As String, parec As PADEPConfigItem) As Boolean
    Dim src As String = ""
    Dim PID As Integer

    'F5|Ps PID<0>:ID<1>:PCPID<2>:MCPID<3>:Stpid<4>
    If entries.Length < 5 Then 'entry not long enough; must at least have the first five items filled
      RaiseMessage(SeverityLevel.Problem, "PADEP-0104", "Unable to parse O Record.")
      Return False
    End If

    'Ps PID <0> - the PID to accumulate
    src = entries(0).Trim
    PID = PIDFunctions.StrToPID(src, True)
    If PID = 0 Then
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0105",
                   String.Format("Error is parsing '{0}' to PID.", src))
      Return False
    ElseIf Not di.Param_DoesExist(PID) Then
      RaiseMessage(SeverityLevel.Problem, "PADEP-0106", String.Format("PID {0} not found.", src))
      Return False
    Else
      parec.mPID = PID
    End If

    'ni  <1> - allows only one occurrence of the PID
    src = entries(1).Trim
    ' The ID is stored from the Integer parse directly, so it always fits EmissionResultIDCode.
    If Integer.TryParse(src, PID) Then
      parec.mID = PID
    Else
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0107",
                   String.Format("'{0}' is not a valid ID.", src))
      Return False
    End If

    'PCode PID [-]<2> - Process Code associated with the Ps PID generally obtained from reference tables in
    'the DEP database or the certificate provided by the PADEP monitor installer.
    src = entries(2).Trim
    PID = PIDFunctions.StrToPID(src, True)
    If PID = 0 Then
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0108",
                   String.Format("Error in parsing '{0}' to PID.", src))
      Return False
    ElseIf Not di.Param_DoesExist(PID) Then
      RaiseMessage(SeverityLevel.Problem, "PADEP-0109", String.Format("PID {0} not found.", src))
      Return False
    Else
      parec.mPCPID = PID
    End If

    'op PID <3> - careful here; it's actually the occ pid not the op pid.
    ' that's what the report looks at though; the field is 'op_pid' because it was copied from report naming convention (in C++)
    src = entries(3).Trim
    PID = PIDFunctions.StrToPID(src, True)
    If PID = 0 Then
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0110",
                   String.Format("Error in parsing '{0}' to PID.", src))
      Return False
    ElseIf Not di.Param_DoesExist(PID) Then
      RaiseMessage(SeverityLevel.Problem, "PADEP-0111", String.Format("PID {0} not found.", src))
      Return False
    Else
      parec.mOccPID = PID
    End If

    'Short Term PID <4> - in legacy, short term PID never used; FF used instead.
    'However, it is a field in the config defs file--probably where the fields were taken from
    src = entries(4).Trim
    ' Field 4 is validated here but assigned only at the end of this function.
    PID = PIDFunctions.StrToPID(src, True)
    If PID = 0 Then
      RaiseMessage(SeverityLevel.Problem,
                   "PADEP-0112",
                   String.Format("Error in parsing '{0}' to PID.", src))
      Return False
    ElseIf Not di.Param_DoesExist(PID) Then
      RaiseMessage(SeverityLevel.Problem, "PADEP-0113", String.Format("PID {0} not found.", src))
      Return False
    End If

    'COMPLETE MODCLIST PIDS
    'Lookup MODC Value

    'Ps PID[-]<5> - Entered as "NV". Selects "NV" as the MODC value. Format as an O Record
    'Value Replacement PID (Vrp PID)[-] <11> - Allows an alternative PID to be substituted as the population of values for an opacity (ambient, background, etc) occurrence (DEP Code 892). This is common for Borough monitors.
    'If the ValRepPID is populated in the Configuration Record, then Ps PID value will be deleted, and the ValRepPid value will be substituted as the opacity occurrence data.

    'none of these are put into configuration
    parec.m1MinPID = PID
    parec.mMCPID = parec.mPID
    parec.mMODCDetermination = MCPCConversions.MODCDeterminationEnum.NV
    parec.mMODCPID = parec.mPID
    parec.mMCOnOrOff = False
    parec.mValueReplacementPID = 0

    Return True
  End Function

  ''' <summary>
  ''' Builds the whole configuration from DI records. Returns Nothing only when DI is missing or
  ''' not set up; bad records are skipped, and a partial configuration is still returned.
  ''' </summary>
  Public Function GetPADEPConfiguration(di As DIWrapper, msgBoxOnError As Boolean) As CeDARPADEPConfiguration

    Dim config As New CeDARPADEPConfiguration
    Dim allRecordsLoaded As Boolean = True

    'probe di
    If di Is Nothing OrElse Not di.SetupIsOK Then
      RaiseMessage(SeverityLevel.Unexpected, "PADEP-0114", "Unable to load PADEP configuration without DI.")
      Return Nothing
    End If

    'get the record list using the GetPADEPRecords
    Dim li As List(Of PADEPRecordWrapper) = di.GetPADEPRecords
    ' An empty record list is Info only and does not set the error flag, so no message box
    ' appears.
    If li Is Nothing OrElse li.Count = 0 Then
      RaiseMessage(SeverityLevel.Info, "PADEP-0115", "No PADEP records found in configuration.")
    Else
      'else, convert each PADEPRecordWrapper to PADEPConfigItem using PADEPConfigItemFromWrapper()
      For Each rcd As PADEPRecordWrapper In li
        Dim pcerec As PADEPConfigItem = PADEPConfigItemFromWrapper(di, rcd)
        ' allRecordsLoaded only drives the single message box at the end. Loading continues after
        ' each bad record.
        If pcerec Is Nothing Then 'skip if nothing returned ... warning will have been thrown already
          allRecordsLoaded = False
          RaiseMessage(SeverityLevel.Warn, "PADEP-0116", "Error in loading PADEP record.", {"RecordType=" & rcd.RecordType, "SourceText=" & rcd.SourceText})
        ElseIf pcerec.RecordType = PADEPConfigItem.ConfigRecordTypeEnum.G Then 'do PADEPFacilityDefinition
          ' The first G record becomes the facility definition; later ones are dropped.
          ' FacilityDefinition stays Nothing if no G record loads.
          If config.FacilityDefinition Is Nothing Then
            config.mFacilityConfiguration = pcerec
          Else
            allRecordsLoaded = False
            RaiseMessage(SeverityLevel.Warn, "PADEP-0117", "Ignoring duplicate of facility definition.", {"SourceText=" & rcd.SourceText})
          End If

        Else 'normal config
          'mUnitNames
          Dim pid% = pcerec.PID
          ' The unit number comes from the Ps PID. All per-unit dictionaries and the unit-name
          ' table are keyed on it.
          Dim unum% = PIDFunctions.GetPIDPart(pid, PIDFunctions.PIDPartEnum.UnitNum)
          ' The unit name is registered before the record type and duplicates are checked. A
          ' unit therefore gets a name even if this record is then dropped.
          If Not config.mUnitNames.ContainsKey(unum) Then
            config.mUnitNames.Add(unum, di.Utils_GetUnitName(pid))
          End If

          'populate the setting specific to recordtype/dep code for the unitnum
          Dim pcerecs As List(Of PADEPConfigItem) = Nothing
          'select by recordtype and find the appropriate configitem list to update
          'for records with product IDs, if an ID already exists for the product in unit, then ignore
          Select Case pcerec.RecordType
            Case PADEPConfigItem.ConfigRecordTypeEnum.E2, PADEPConfigItem.ConfigRecordTypeEnum.E
              If Not config.m884Defs.ContainsKey(unum) Then
                pcerecs = New List(Of PADEPConfigItem)
                config.m884Defs.Add(unum, pcerecs)
              Else
                pcerecs = config.m884Defs(unum)
              End If

              ' Duplicates are keyed on unit plus ID. E and E2 share m884Defs, so an E and an E2
              ' with the same ID on one unit collide and the later one is dropped. An O record
              ' with the same ID lives in m892Defs and does not collide.
              If config.HourlyEmissionDefinition(unum, pcerec.EmissionResultIDCode) IsNot Nothing Then
                ' Clearing pcerecs is what stops the add after the Select.
                pcerecs = Nothing
                allRecordsLoaded = False
                RaiseMessage(SeverityLevel.Warn, "PADEP-0118", "Ignoring duplicate of emission definition.", {"SourceText=" & rcd.SourceText})
              End If

            Case PADEPConfigItem.ConfigRecordTypeEnum.L
              If Not config.m888Defs.ContainsKey(unum) Then
                pcerecs = New List(Of PADEPConfigItem)
                config.m888Defs.Add(unum, pcerecs)
              Else
                pcerecs = config.m888Defs(unum)
              End If

              'only one of these record types is allowed per analyzer
              If config.LinearityDefinition(unum, pcerec.AnalyzerIDCode) IsNot Nothing Then
                allRecordsLoaded = False
                pcerecs = Nothing
                RaiseMessage(SeverityLevel.Warn, "PADEP-0119", "Ignoring duplicate of linearity definition.", {"SourceText=" & rcd.SourceText})
              End If

            Case PADEPConfigItem.ConfigRecordTypeEnum.O
              If Not config.m892Defs.ContainsKey(unum) Then
                pcerecs = New List(Of PADEPConfigItem)
                config.m892Defs.Add(unum, pcerecs)
              Else
                pcerecs = config.m892Defs(unum)
              End If

              'only one of these record types is allowed per analyzer
              If config.OpacityDefinition(unum, pcerec.EmissionResultIDCode) IsNot Nothing Then
                allRecordsLoaded = False
                pcerecs = Nothing
                RaiseMessage(SeverityLevel.Warn, "PADEP-0120", "Ignoring duplicate of opacity definition.", {"SourceText=" & rcd.SourceText})
              End If

            Case Else
              allRecordsLoaded = False
              pcerecs = Nothing
              RaiseMessage(SeverityLevel.Warn, "PADEP-0121", "Ignoring unhandled record type.", {"SourceText=" & rcd.SourceText})
          End Select

          'just add the object to the newly obtained list
          If pcerecs IsNot Nothing Then pcerecs.Add(pcerec)
        End If
      Next

    End If

    'alert the user to errors
    If Not allRecordsLoaded Then
      ' At most one message box appears, however many records failed. With msgBoxOnError False,
      ' the RaiseMessage output is the only signal.
      If msgBoxOnError Then
        MsgBox("Configuration errors detected.",
               MsgBoxStyle.Exclamation,
               "PADEP Utility")
      End If
    End If

    'good to go
    Return config

  End Function

  ''' <summary>
  ''' One parsed configuration record. Fields are filled only by the parsers in this module.
  ''' Properties throw for record types whose value is not meaningful for that type.
  ''' </summary>
  Public Class PADEPConfigItem
    Friend mConfigRecord As PADEPRecordWrapper
    Friend mRecordType As ConfigRecordTypeEnum
    Friend mID As Long

    'these vals depend on the record type
    Friend mPID As Integer
    Friend m1MinPID As Integer
    Friend mPCPID As Integer
    Friend mMCPID As Integer
    Friend mMCOnOrOff As Boolean
    Friend mValueReplacementPID As Integer
    Friend mMODCDetermination As MCPCConversions.MODCDeterminationEnum
    Friend mMODCPID As Integer
    Friend mOccPID As Integer
    Friend mDescription As String

    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Comments give each type's format pairing. E and E2 share storage and duplicate checks.
    ''' </summary>
    Public Enum ConfigRecordTypeEnum
      Unknown
      G 'F1:G2
      E2 'F2:E2
      E 'F2:E2
      L 'F4:L2
      O 'F5:O2
    End Enum

    Public ReadOnly Property RecordType As ConfigRecordTypeEnum
      Get
        Return mRecordType
      End Get
    End Property

    ''' <summary>
    ''' Valid only for G. CInt cannot overflow because the G parser accepts only Integer IDs.
    ''' </summary>
    Public ReadOnly Property DEPFacilityIDCode As Integer
      Get
        Select Case mRecordType
          Case ConfigRecordTypeEnum.G
            Return CInt(mID)
          Case Else
            Throw New Exception("Property not supported for record type")
        End Select
      End Get
    End Property

    ''' <summary>
    ''' Valid for E, E2 and O, whose parsers all accept only Integer IDs.
    ''' </summary>
    Public ReadOnly Property EmissionResultIDCode As Integer
      Get
        Select Case mRecordType
          Case ConfigRecordTypeEnum.E2, ConfigRecordTypeEnum.E
            Return CInt(mID)
          Case ConfigRecordTypeEnum.O
            Return CInt(mID)
          Case Else
            Throw New Exception("Property not supported for record type")
        End Select
      End Get
    End Property

    ''' <summary>
    ''' Valid only for L, the one type whose ID may exceed the Integer range.
    ''' </summary>
    Public ReadOnly Property AnalyzerIDCode As Long
      Get
        Select Case mRecordType
          Case ConfigRecordTypeEnum.L
            Return mID
          Case Else
            Throw New Exception("Property not supported for record type")
        End Select
      End Get
    End Property

    Public ReadOnly Property PID As Integer
      Get
        Return mPID
      End Get
    End Property

    ''' <summary>
    ''' Valid only for O; the value is the field-4 PID.
    ''' </summary>
    Public ReadOnly Property ShortTermPID As Integer
      Get
        Select Case mRecordType
          Case ConfigRecordTypeEnum.O
            Return m1MinPID
          Case Else
            Throw New Exception("Property not supported for record type")
        End Select
      End Get
    End Property

    Public ReadOnly Property ProcessCodePID As Integer
      Get
        Return mPCPID
      End Get
    End Property

    Public ReadOnly Property MonitorCodePID As Integer
      Get
        Return mMCPID
      End Get
    End Property

    Public ReadOnly Property ValueReplacementPID As Integer
      Get
        Select Case mRecordType
          Case ConfigRecordTypeEnum.E2
            Return mValueReplacementPID
          Case ConfigRecordTypeEnum.E, ConfigRecordTypeEnum.O
            Return mValueReplacementPID
          Case Else
            Throw New Exception("Property not supported for record type")
        End Select
      End Get
    End Property

    'Determines how the MODC Value is populated
    Public ReadOnly Property MODCDetermination As MCPCConversions.MODCDeterminationEnum
      Get
        Select Case mRecordType
          Case ConfigRecordTypeEnum.E2, ConfigRecordTypeEnum.E
            Return mMODCDetermination
          Case ConfigRecordTypeEnum.O
            Return mMODCDetermination
          Case Else
            Throw New Exception("Property not supported for record type")
        End Select
      End Get
    End Property

    Public ReadOnly Property MODCPID As Integer
      Get
        Select Case mRecordType
          Case ConfigRecordTypeEnum.E2, ConfigRecordTypeEnum.E
            Return mMODCPID
          Case ConfigRecordTypeEnum.O
            Return mMODCPID
          Case Else
            Throw New Exception("Property not supported for record type")
        End Select
      End Get
    End Property

    ''' <summary>
    ''' Valid only for O; the O parser always sets a nonzero occurrence PID.
    ''' </summary>
    Public ReadOnly Property OccPID As Integer
      Get
        Select Case mRecordType
          Case ConfigRecordTypeEnum.O
            Return mOccPID
          Case Else
            Throw New Exception("Property not supported for record type")
        End Select
      End Get
    End Property

    Public ReadOnly Property MCOnline As Boolean
      Get
        Select Case mRecordType
          Case ConfigRecordTypeEnum.E2, ConfigRecordTypeEnum.E, ConfigRecordTypeEnum.O
            Return mMCOnOrOff
          Case Else
            Throw New Exception("Property not supported for record type")
        End Select
      End Get
    End Property

    ''' <summary>
    ''' Always False for E, E2 and O; throws for G, L and Unknown.
    ''' </summary>
    Public ReadOnly Property SubstitutedDataIsInvalid As Boolean
      Get
        Select Case mRecordType
          Case ConfigRecordTypeEnum.E2
            Return False
          Case ConfigRecordTypeEnum.E
            Return False
          Case ConfigRecordTypeEnum.O
            Return False
          Case Else
            Throw New Exception("Property not supported for record type")
        End Select
      End Get
    End Property

    Public ReadOnly Property Description As String
      Get
        Return mDescription
      End Get
    End Property

  End Class

  ''' <summary>
  ''' The loaded configuration. Dictionaries are keyed by unit number: m884Defs holds E and E2
  ''' items, m888Defs L items, m892Defs O items. The facility G item is held separately.
  ''' </summary>
  Public Class CeDARPADEPConfiguration

    Friend mFacilityConfiguration As PADEPConfigItem 'F1:F2 record; facility identity
    Friend mUnitNames As Dictionary(Of Integer, String)
    Friend m884Defs As Dictionary(Of Integer, List(Of PADEPConfigItem))
    Friend m888Defs As Dictionary(Of Integer, List(Of PADEPConfigItem))
    Friend m892Defs As Dictionary(Of Integer, List(Of PADEPConfigItem))
    'mutil PIDs? can be gotten from DEP codes/parameter index programmatically.

    Friend Sub New()
      mFacilityConfiguration = Nothing
      mUnitNames = New Dictionary(Of Integer, String)
      m884Defs = New Dictionary(Of Integer, List(Of PADEPConfigItem))
      m888Defs = New Dictionary(Of Integer, List(Of PADEPConfigItem))
      m892Defs = New Dictionary(Of Integer, List(Of PADEPConfigItem))
    End Sub

    Public Function FacilityDefinition() As PADEPConfigItem
      Return mFacilityConfiguration
    End Function

    ''' <summary>
    ''' Returns the internal dictionary itself, so changes by the caller alter this configuration.
    ''' </summary>
    Public Function UnitsToReport() As Dictionary(Of Integer, String)
      Return mUnitNames
    End Function

    ''' <summary>
    ''' Returns an empty string for a unit with no loaded record.
    ''' </summary>
    Public Function UnitName(unitNumber As Integer) As String
      If mUnitNames.ContainsKey(unitNumber) Then
        Return mUnitNames(unitNumber)
      Else
        Return ""
      End If
    End Function

    ''' <summary>
    ''' Distinct IDs in load order. An empty list means no E or E2 records for the unit.
    ''' </summary>
    Public Function HourlyEmissionCodeIDs(unitNumber As Integer) As List(Of Integer)
      Dim hci As New List(Of Integer)
      If m884Defs.ContainsKey(unitNumber) Then
        For Each pci As PADEPConfigItem In m884Defs(unitNumber)
          If Not hci.Contains(pci.EmissionResultIDCode) Then hci.Add(pci.EmissionResultIDCode)
        Next
      End If
      Return hci
    End Function

    ''' <summary>
    ''' Linear scan. Also used during loading as the duplicate check, so at most one item per ID
    ''' exists per unit.
    ''' </summary>
    Public Function HourlyEmissionDefinition(unitNumber As Integer, resultCodeID As Integer) As PADEPConfigItem
      If m884Defs.ContainsKey(unitNumber) Then
        For Each defn As PADEPConfigItem In m884Defs(unitNumber)
          If resultCodeID = defn.EmissionResultIDCode Then Return defn
        Next
      End If
      Return Nothing
    End Function

    Public Function LinearityAnalyzerIDs(unitNumber As Integer) As List(Of Long)
      Dim aid As New List(Of Long)
      If m888Defs.ContainsKey(unitNumber) Then
        For Each pci As PADEPConfigItem In m888Defs(unitNumber)
          If Not aid.Contains(pci.AnalyzerIDCode) Then aid.Add(pci.AnalyzerIDCode)
        Next
      End If
      Return aid
    End Function

    ''' <summary>
    ''' Used during loading to reject a second L record for the same analyzer on a unit.
    ''' </summary>
    Public Function LinearityDefinition(unitNumber As Integer, analyzerID As Long) As PADEPConfigItem
      If m888Defs.ContainsKey(unitNumber) Then
        For Each defn As PADEPConfigItem In m888Defs(unitNumber)
          If analyzerID = defn.AnalyzerIDCode Then Return defn
        Next
      End If
      Return Nothing
    End Function

    Public Function OpacityEmissionCodeIDs(unitNumber As Integer) As List(Of Integer)
      Dim hci As New List(Of Integer)
      If m892Defs.ContainsKey(unitNumber) Then
        For Each pci As PADEPConfigItem In m892Defs(unitNumber)
          If Not hci.Contains(pci.EmissionResultIDCode) Then hci.Add(pci.EmissionResultIDCode)
        Next
      End If
      Return hci
    End Function

    ''' <summary>
    ''' Used during loading to reject a second O record with the same ID on a unit.
    ''' </summary>
    Public Function OpacityDefinition(unitNumber As Integer, resultCodeID As Integer) As PADEPConfigItem
      If m892Defs.ContainsKey(unitNumber) Then
        For Each defn As PADEPConfigItem In m892Defs(unitNumber)
          If resultCodeID = defn.EmissionResultIDCode Then Return defn
        Next
      End If
      Return Nothing
    End Function

    'PIDs for occurrences used to generate Form (1,4) value
    Public Function PIDsToLoad_DPAs(unitNumber As Integer) As List(Of Integer)
      Return PIDsToLoad_DPAs(unitNumber, TimeInterval.OneHour)
    End Function

    ''' <summary>
    ''' For OneHour, collects each E or E2 item's Ps, MC, PC and MODC PIDs, its nonzero VR PID,
    ''' and each O item's Ps PID. For any other interval, only O short-term PIDs are collected.
    ''' </summary>
    Public Function PIDsToLoad_DPAs(unitNumber As Integer, timeType As TimeInterval) As List(Of Integer)
      Dim pids As New List(Of Integer)
      If timeType = TimeInterval.OneHour Then
        If m884Defs.ContainsKey(unitNumber) Then
          '...one hour data
          For Each cfg As PADEPConfigItem In m884Defs(unitNumber)
            If Not pids.Contains(cfg.PID) Then pids.Add(cfg.PID)
            If Not pids.Contains(cfg.MonitorCodePID) Then pids.Add(cfg.MonitorCodePID)
            If Not pids.Contains(cfg.ProcessCodePID) Then pids.Add(cfg.ProcessCodePID)
            If Not pids.Contains(cfg.MODCPID) Then pids.Add(cfg.MODCPID)
            If cfg.ValueReplacementPID Then
              If Not pids.Contains(cfg.ValueReplacementPID) Then pids.Add(cfg.ValueReplacementPID)
            End If
          Next
        End If
        If m892Defs.ContainsKey(unitNumber) Then
          '...defined OP definitions
          For Each cfg As PADEPConfigItem In m892Defs(unitNumber)
            If Not pids.Contains(cfg.PID) Then pids.Add(cfg.PID)
          Next
        End If
      Else
        '...otherwise short-term op; not needed for report just use next pid
        If m892Defs.ContainsKey(unitNumber) Then
          For Each cfg As PADEPConfigItem In m892Defs(unitNumber)
            If Not pids.Contains(cfg.ShortTermPID) Then pids.Add(cfg.ShortTermPID)
          Next
        End If
      End If
      ' Every add is guarded by Contains, so zero appears at most once. A single Remove
      ' therefore clears the zero PIDs left by defaulted MC, MODC or short-term fields.
      If pids.Contains(0) Then pids.Remove(0)
      Return pids
    End Function

    Public Function PIDsToLoad_QATests(unitNumber As Integer) As List(Of Integer)
      Dim pids As New List(Of Integer)
      If m888Defs.ContainsKey(unitNumber) Then
        For Each cfg As PADEPConfigItem In m888Defs(unitNumber)
          If Not pids.Contains(cfg.PID) Then pids.Add(cfg.PID)
        Next
      End If
      Return pids
    End Function

    Public Function PIDsToLoad_QATests_WithDescription(unitNumber As Integer) As Dictionary(Of Integer, String)
      Dim pids As New Dictionary(Of Integer, String)
      If m888Defs.ContainsKey(unitNumber) Then
        For Each cfg As PADEPConfigItem In m888Defs(unitNumber)
          ' For a PID with several L records, the first record's description is kept.
          If Not pids.ContainsKey(cfg.PID) Then pids.Add(cfg.PID, cfg.Description)
        Next
      End If
      Return pids
    End Function

    Public Function PIDsToLoad_Occurrences(unitNumber As Integer) As Dictionary(Of Integer, Integer)
      Dim pids As New Dictionary(Of Integer, Integer)
      If m892Defs.ContainsKey(unitNumber) Then
        For Each cfg As PADEPConfigItem In m892Defs(unitNumber)
          ' Maps occurrence PID to short-term PID; the first O item for an occurrence PID wins.
          If Not pids.ContainsKey(cfg.OccPID) Then pids.Add(cfg.OccPID, cfg.ShortTermPID)
        Next
      End If
      ' Zero is removed as in PIDsToLoad_DPAs.
      If pids.ContainsKey(0) Then pids.Remove(0)
      Return pids
    End Function

  End Class

End Module
