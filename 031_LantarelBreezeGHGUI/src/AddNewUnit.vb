Public Class AddNewUnit

#Region "Members"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Provides the selected unit type.  Returns Unknown if no unit type has 
    ''' been selected.
    ''' </summary>
    Public ReadOnly Property SelectedUnitType() As BreezeGhgUnitType
        Get
            ' Only direct children are scanned, so a radio button placed inside a panel or group
            ' box would never be found.
            For Each ctl As Control In Me.Controls
                If TypeOf ctl Is RadioButton Then
                    Dim rdo As RadioButton = CType(ctl, RadioButton)
                    If rdo.Checked Then
                        ' Every RadioButton on this control needs a numeric Tag equal to a
                        ' BreezeGhgUnitType value, or CLng throws here.
                        Return CType(CLng(rdo.Tag), BreezeGhgUnitType)
                    End If
                End If
            Next

            ' If we reach here, no unit type has been selected
            Return BreezeGhgUnitType.Unknown
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the user has selected a Part 75 unit type or other.
    ''' </summary>
    Public ReadOnly Property IsPart75UnitTypeSelected() As Boolean
        Get
            Return BreezeGhgUnitTypeFunctions.IsPart75UnitType(SelectedUnitType)
        End Get
    End Property

    ''' <summary>
    ''' Provides a uniqueish name for the unit as defined by the user.
    ''' </summary>
    Public ReadOnly Property UnitName() As String
        Get
            ' Only the selected group's text boxes count, so text typed into the other group is
            ' ignored.
            If IsPart75UnitTypeSelected Then
                Return Part75UspIDTextbox.Text
            Else
                Return OtherUnitName.Text
            End If
        End Get
    End Property

    ''' <summary>
    ''' Provides a description of the unit as defined by the user.
    ''' </summary>
    Public ReadOnly Property UnitDescription() As String
        Get
            If IsPart75UnitTypeSelected Then
                ' With no ORIS the description is Nothing, not an empty string, even if a unit ID
                ' was typed.
                If Part75OrisTextbox.Text.Length = 0 Then
                    Return Nothing
                Else
                    ' ORIS "3" with ID "1" gives "ORIS 3, 1".
                    Return String.Format("ORIS {0}, {1}", Part75OrisTextbox.Text, Part75UspIDTextbox.Text)
                End If
            Else
                Return OtherUnitDescription.Text
            End If
        End Get
    End Property

    ''' <summary>
    ''' Provides the plant code (ORIS number) if provided by the user.
    ''' </summary>
    Public ReadOnly Property PlantCode() As String
        Get
            If IsPart75UnitTypeSelected Then
                Return Part75OrisTextbox.Text
            Else
                Return OtherPlantcodeTextbox.Text
            End If
        End Get
    End Property
#End Region

End Class
