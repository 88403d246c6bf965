''' <summary>
''' What a COM host needs of the control: OLE colour integers, and Leave, Validating and Validated
''' raised for the control as a whole rather than for each child.
''' </summary>
Friend NotInheritable Class ActiveXControlHelpers

    Friend Shared Function GetColorFromOleColor(ByVal oleColor As Integer) As Color
        Return ColorTranslator.FromOle(oleColor)
    End Function

    Friend Shared Function GetOleColorFromColor(ByVal color As Color) As Integer
        Return ColorTranslator.ToOle(color)
    End Function

    ''' <summary>
    ''' The control lost focus: ValidationHandler runs the leave path once focus is outside the
    ''' control and all its children.
    ''' </summary>
    Friend Shared Sub HandleFocus(ByVal control As Estados)
        control.ValidationHandler(control, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Hooks the handler to the focus loss of the control and of every child inside it.
    ''' </summary>
    Friend Shared Sub WireUpHandlers(ByVal control As Control, ByVal handler As EventHandler)
        AddHandler control.LostFocus, handler
        For Each child As Control In control.Controls
            WireUpHandlers(child, handler)
        Next
    End Sub

End Class
