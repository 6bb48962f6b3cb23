''' <summary>
''' Checks Parse_RPN on postfix text, where the value pushed last is the right operand: "10 4 -"
''' gives 6 and "10 4 /" gives 2.5.
''' </summary>
Public Class RegistrationTests

    <Fact>
    Public Sub Parse_RPN_takes_the_top_of_the_stack_as_the_right_operand()
        Using form As New Form1()
            Assert.Equal(6.0, form.Parse_RPN("10 4 -"))
            Assert.Equal(20.0, form.Parse_RPN("3 2 + 4 *"))
            Assert.Equal(2.5, form.Parse_RPN("10 4 /"))
        End Using
    End Sub

End Class
