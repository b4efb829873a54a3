''' <summary>
''' Small stateless helpers: rounding half away from zero, age at a reference date in years or
''' months, joining message lines, and a yearly annuity factor from a yearly percentage rate.
''' </summary>
Friend Module modNhgFunctions
    Public Function RondAf(ByVal bd As Double, ByVal an_Decimalen As Integer) As Double
        ' Rounds the magnitude, then restores the sign: 1.25 and -1.25 to one decimal give 1.3 and
        ' -1.3.
        Return Math.Sign(bd) * (Int(Math.Abs(bd) * 10 ^ an_Decimalen + 0.5) / (10 ^ an_Decimalen))
    End Function
    Public Function GetLeeftijdOpDatum _
        (ByVal dt_geboorte As Date, ByVal dt_peil As Date, Optional ByVal in_Maanden As Boolean = False) As Integer
        If Not IsDBNull(dt_geboorte) And Not IsDBNull(dt_peil) _
           And dt_geboorte <> Date.MinValue And dt_peil <> Date.MinValue _
       Then
            If Day(dt_geboorte) <> 0 And Day(dt_peil) <> 0 _
           And Month(dt_geboorte) <> 0 And Month(dt_peil) <> 0 _
           And Year(dt_geboorte) <> 0 And Year(dt_peil) <> 0 _
       Then
                Dim in_Leeftijd As Integer
                in_Leeftijd = CInt(DateDiff("m", dt_geboorte, dt_peil))
                ' DateDiff counts crossed month boundaries, so one is dropped when the birth day
                ' is not yet reached: 15 March to 10 March forty years later is 479 months, 39
                ' years.
                If Day(dt_geboorte) > Day(dt_peil) Then in_Leeftijd = in_Leeftijd - 1
                If in_Maanden Then
                    GetLeeftijdOpDatum = in_Leeftijd
                Else
                    GetLeeftijdOpDatum = (in_Leeftijd \ 12)
                End If
            End If
        End If
    End Function

    Public Sub AddMelding(ByVal om_Add As String, ByRef om_Melding As String)
        'IN: om_Add            : de String om toe te voegen aan om_Melding
        'IN/UIT: om_Melding    : de reeds aanwezige melding(en) ; het resultaat
        'doet de toevoeging aan om_Melding
        If om_Melding <> "" Then om_Melding = om_Melding + vbCrLf
        om_Melding = om_Melding + om_Add
    End Sub

    Public Function GetAnnuFactor(ByVal pc_Rente As Single, ByVal an_Mnd As Integer) As Double
        'bepaal annuiteitsfactor
        If pc_Rente <> 0 Then
            Dim bd_Fct As Double
            bd_Fct = (1 + pc_Rente / 1200) ^ an_Mnd
            ' pc_Rente / 100 is twelve times the monthly rate, giving the yearly payment per unit
            ' lent: 6 over 360 months gives about 0.0719.
            Return pc_Rente / 100 * bd_Fct / (bd_Fct - 1)
        Else
            Return 0
        End If
    End Function

End Module
