Imports System.Windows.Forms

Public Class DB
    ''' <summary>
    ''' Use when reading columns: DBNull becomes Nothing, and every other value passes through
    ''' unchanged.
    ''' </summary>
    Public Shared Function DBNullToNothing(ByVal value As Object) As Object
        If IsDBNull(value) Then
            Return Nothing
        End If
        Return value
    End Function

    ''' <summary>
    ''' The reverse, for parameter values: Nothing becomes DBNull.Value.
    ''' </summary>
    Public Shared Function NothingToDBNull(ByVal value As Object) As Object
        If IsNothing(value) Then
            Return DBNull.Value
        End If
        Return value
    End Function

    Public Shared Function VazioToNothing(ByVal value As Object) As Object
        ' Blank or whitespace-only text becomes Nothing. Value must not be Nothing, since ToString
        ' is called on it.
        If value.ToString.Trim = String.Empty Then
            Return Nothing
        End If
        Return value
    End Function

    Public Shared Sub DtpHora(ByVal dtp As DateTimePicker, ByVal value As Object)
        If IsDate(value) Then
            DtpColocaHora(dtp)
            dtp.Value = value
        Else
            DtpTiraHora(dtp)
        End If
    End Sub

    Public Shared Sub DtpTiraHora(ByVal dtp As DateTimePicker)
        dtp.Format = DateTimePickerFormat.Custom
        ' A single-space format makes the picker look empty, and GetDtpHora and GetDtpData read
        ' that trimmed empty text as no value.
        dtp.CustomFormat = " "
    End Sub

    Public Shared Sub DtpColocaHora(ByVal dtp As DateTimePicker)
        dtp.Format = DateTimePickerFormat.Custom
        dtp.CustomFormat = "HH:mm"
    End Sub

    Public Shared Function GetDtpHora(ByVal dtp As DateTimePicker) As Object
        If dtp.Text.Trim = String.Empty Then
            Return Nothing
        End If
        ' The "HH:mm" text is joined with today's date, so the date part is always today.
        Return CDate(Now.ToShortDateString & " " & dtp.Text)
    End Function

    Public Shared Function GetDtpData(ByVal dtp As DateTimePicker) As Object
        If dtp.Text.Trim = String.Empty Then
            Return Nothing
        End If
        Return CDate(dtp.Text)
    End Function

    Public Shared Function HoraToDate(ByVal value As Object) As Nullable(Of Date)
        If IsDBNull(value) Then Return Nothing
        ' Uses the first five characters, expected "HH:mm", on today's date: "08:30:00" gives
        ' today at 08:30.
        Return CDate(Now.ToShortDateString & " " & value.ToString.Substring(0, 5))
    End Function
End Class
