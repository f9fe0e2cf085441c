Namespace Global.PrinoVikTextBase

    ''' <summary>
    ''' One entry of a bound ComboBox: Name is shown (DisplayMember) and Value is returned by
    ''' SelectedValue (ValueMember).
    ''' </summary>
    Public Class cComboItem

        Public Property Name As String
        Public Property Value As String

        Public Sub New(Name As String, Value As String)
            Me.Name = Name
            Me.Value = Value
        End Sub

    End Class

End Namespace
