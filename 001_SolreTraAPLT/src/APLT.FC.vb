''' <summary>
''' Maps numeric signal-type codes to display text and back for the rest of the program. The Signals
''' enum supplies the codes, and mcolSignals pairs each code with the text shown for it.
''' GetSignalString and GetSignalID look up one direction each, and GetSignals_MeaningFull returns a
''' filtered copy for lists. All three read the same shared dictionary and never change it. Any
''' exception is shown in a message box through ErrHnd, and the caller then gets the default or
''' partly built result.
''' </summary>
Public Module mSignals

    Public Enum Signals
        ''' <summary>
        ''' Unknown is the fallback result of GetSignalID. Real codes start at 50, so 1 to 49 are
        ''' never used.
        ''' </summary>
        Unknown = 0

        VDC0_10 = 50

        Incremental24VAC = 51

        Maintained24VAC_240VAC = 52

        Resistive = 53

        Nickel_1K_RTD = 54
        NTC_2_25K_Type2_Thermistor = 55
        Platinum_1K_RTD = 56
        Silicon_A99B = 57

        Curr4_20mA = 58

        DryContactPulsed = 59
        DryContactMaintained = 60

        N_A = 61
        All = 62
        SAB = 63
        FCB = 64

        Integrated = 65
        IntegratedVelocityPressure = 66
        VAVVelocityPressure = 67

        NTC_10K_TypeL_Thermistor = 68

        StartStop24VAC = 69
        Pulse24VAC = 70
        Maintained24VAC = 71

        Pulse24VAC_240VAC = 72
        StartStop24VAC_240VAC = 73
        WirelessEthernet = 74

        Incremental24VAC_240VAC = 75

        RT_SiliconA99B = 76
        RT_Platinum1K_RTD = 77
        RT_Nickel_1K_RTD_JALBERIO = 78
        RT_Nickel_1K_RTD_JCIext = 79
        RT_Nickel_1K_RTD_LG = 80
        RT_Nickel_1K_RTD_DIN = 81

        RT_NTC_10K_TypeL_Thermistor = 82

        RT_0_10VDC = 83
        RT_0_20mA = 84

        RT_DryContactMaintained = 85
        RT_Maintained24VAC_240VAC = 86

        LED_Driver = 87
        IntegratedDigitalVelocityPressure = 88
        IntegratedTemporaryOccupancy = 89

        StartStop100VAC = 90
        ''' <summary>
        ''' With no explicit value, Pulse100VAC takes 91 and Maintained100VAC takes 92 by counting
        ''' on from 90. That keeps the explicit 93 on Incremental100VAC in sequence. Inserting a
        ''' member here would shift both values.
        ''' </summary>
        Pulse100VAC
        Maintained100VAC
        Incremental100VAC = 93

        Resistive_1500 = 94

        NTC_10K_Type3Thermistor = 95
        NTC_10K_Type3ThermistorSE = 96
    End Enum

    ''' <summary>
    ''' Keys are the enum values widened to Integer, and values are the display text. NameOf gives
    ''' the bare member name, for example "Resistive_1500". The collection initializer calls Add for
    ''' each entry, so a repeated key would throw while the module is being initialized.
    ''' </summary>
    Dim mcolSignals As New Dictionary(Of Integer, String) From {
            {Signals.Unknown, NameOf(Signals.Unknown)},
            {Signals.VDC0_10, "0-10VDC"},
            {Signals.Incremental24VAC, "24VAC Incremental"},
            {Signals.Maintained24VAC_240VAC, "24VAC-240VAC Maintained"},
            {Signals.Resistive, NameOf(Signals.Resistive)},
            {Signals.Nickel_1K_RTD, "Nickel 1K RTD"},
            {Signals.NTC_2_25K_Type2_Thermistor, "2.25K NTC Type 2 Thermistor"},
            {Signals.Platinum_1K_RTD, "Platinum 1K RTD"},
            {Signals.Silicon_A99B, "Silicon A99B"},
            {Signals.Curr4_20mA, "4-20mA"},
            {Signals.DryContactPulsed, "Dry Contact Pulsed"},
            {Signals.DryContactMaintained, "Dry Contact Maintained"},
            {Signals.N_A, "N/A"},
            {Signals.All, NameOf(Signals.All)},
            {Signals.SAB, NameOf(Signals.SAB)},
            {Signals.FCB, NameOf(Signals.FCB)},
            {Signals.Integrated, NameOf(Signals.Integrated)},
            {Signals.IntegratedVelocityPressure, "Integrated Velocity Pressure"},
            {Signals.VAVVelocityPressure, "VAV Velocity Pressure"},
            {Signals.NTC_10K_TypeL_Thermistor, "10K NTC Type L Thermistor"},
            {Signals.StartStop24VAC, "24VAC Start Stop"},
            {Signals.Pulse24VAC, "24VAC Pulse"},
            {Signals.Maintained24VAC, "24VAC Maintained"},
            {Signals.Pulse24VAC_240VAC, "24VAC-240VAC Pulse"},
            {Signals.StartStop24VAC_240VAC, "24VAC-240VAC Start Stop"},
            {Signals.WirelessEthernet, "Wireless Ethernet"},
            {Signals.Incremental24VAC_240VAC, "24VAC-240VAC Incremental"},
            {Signals.RT_SiliconA99B, "RT Silicon A99B"},
            {Signals.RT_Platinum1K_RTD, "RT Platinum 1K RTD"},
            {Signals.RT_Nickel_1K_RTD_JALBERIO, "RT Nickel 1K RTD (JALBERIO)"},
            {Signals.RT_Nickel_1K_RTD_JCIext, "RT Nickel 1K RTD (JALBERIO ext)"},
            {Signals.RT_Nickel_1K_RTD_LG, "RT Nickel 1K RTD (L&G)"},
            {Signals.RT_Nickel_1K_RTD_DIN, "RT Nickel 1K RTD DIN"},
            {Signals.RT_NTC_10K_TypeL_Thermistor, "RT 10K NTC Type L Thermistor"},
            {Signals.RT_0_10VDC, "RT 0-10VDC"},
            {Signals.RT_0_20mA, "RT 0-20mA"},
            {Signals.RT_DryContactMaintained, "RT Dry Contact Maintained"},
            {Signals.RT_Maintained24VAC_240VAC, "RT 24VAC-240VAC Maintained"},
            {Signals.LED_Driver, "LED Driver"},
            {Signals.IntegratedDigitalVelocityPressure, "Integrated Digital Velocity Pressure"},
            {Signals.IntegratedTemporaryOccupancy, "Integrated Temporary Occupancy"},
            {Signals.StartStop100VAC, "100VAC Start Stop"},
            {Signals.Pulse100VAC, "100VAC Pulse"},
            {Signals.Maintained100VAC, "100VAC Maintained"},
            {Signals.Incremental100VAC, "100VAC Incremental"},
            {Signals.Resistive_1500, NameOf(Signals.Resistive_1500)},
            {Signals.NTC_10K_Type3Thermistor, "10K NTC Type 3 Thermistor"},
            {Signals.NTC_10K_Type3ThermistorSE, "10K NTC Type 3 Thermistor SE"}
        }

    ''' <summary>
    ''' Builds a new dictionary, so callers can change the result without touching mcolSignals.
    ''' </summary>
    Public Function GetSignals_MeaningFull() As Dictionary(Of Integer, String)

        Dim colSignalsMeaningful As New Dictionary(Of Integer, String)

        Try
            ' Only these four placeholder codes are filtered out. SAB and the other non-sensor
            ' entries such as Integrated stay in the result.
            Dim lstSignalsMeaningless As New List(Of Integer) From {Signals.All, Signals.FCB, Signals.N_A, Signals.Unknown}

            For Each kvp As KeyValuePair(Of Integer, String) In mcolSignals
                If lstSignalsMeaningless.Contains(kvp.Key) = False Then colSignalsMeaningful.Add(kvp.Key, kvp.Value)
            Next

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
        ' If an exception interrupts the loop, the entries copied so far are still returned.
        Return colSignalsMeaningful
    End Function

    ''' <summary>
    ''' For a code with no entry, the number itself is returned as text, for example 42 gives "42".
    ''' The initial "Unknown" survives only when the lookup throws.
    ''' </summary>
    Public Function GetSignalString(ID As Integer) As String
        Dim foo As String = Signals.Unknown.ToString
        Try
            If mcolSignals.ContainsKey(ID) Then
                foo = mcolSignals(ID)
            Else
                foo = CStr(ID)
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
        Return foo
    End Function

    ''' <summary>
    ''' Reverses GetSignalString only for mapped codes. GetSignalID("42") gives Unknown rather than
    ''' 42, because digit strings are not parsed.
    ''' </summary>
    Public Function GetSignalID(SignalString As String) As Signals
        Dim foo As Signals = Signals.Unknown

        Try

            For Each kvp As KeyValuePair(Of Integer, String) In mcolSignals
                ' UCase on both sides makes the match case-insensitive. For example, "rt 0-10vdc"
                ' finds key 83.
                If UCase(SignalString) = UCase(kvp.Value) Then
                    foo = CType(kvp.Key, Signals)
                    ' Stops at the first matching entry, so if two entries ever shared the same
                    ' text, the one met first during enumeration would win.
                    Exit For
                End If
            Next

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        ' When no entry matches, the result stays Unknown (0). The caller cannot tell this apart
        ' from a real match on "Unknown".
        Return foo
    End Function

    ''' <summary>
    ''' Shows a modal box naming the declaring type and method, joined by a backslash. It does not
    ''' rethrow, so the calling function goes on to return its current value.
    ''' </summary>
    Private Sub ErrHnd(txt1 As String, Method As String, Message As String)
        MsgBox("Error: '" & Message & "'" & vbNewLine &
                  "in " & txt1 & "\" & Method)

    End Sub

End Module
