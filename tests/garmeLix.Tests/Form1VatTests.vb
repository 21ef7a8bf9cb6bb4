''' <summary>
''' Form1's VAT maths, on a Form1 made without its constructor (which starts the sign-in).
''' </summary>
Public Class Form1VatTests

    ''' <summary>
    ''' One form instance is shared by both tests; the VAT methods are called on it without the
    ''' sign-in ever running.
    ''' </summary>
    Private Shared ReadOnly Form As Form1 = NewForm(Of Form1)()

    <Fact>
    Public Sub VatToAdd_IsRateOfNetRoundedToPence_HalvesToEven()
        Assert.Equal(20D, Form.GetTheVatToAdd(20D, 100D))
        ' 20% of 12.34 is 2.468, which rounds to 2.47 at two places.
        Assert.Equal(2.47D, Form.GetTheVatToAdd(20D, 12.34D))
        ' 12.5% of 1 is 0.125, exactly halfway between pence; rounding to even keeps 0.12 where
        ' rounding half up would give 0.13.
        Assert.Equal(0.12D, Form.GetTheVatToAdd(12.5D, 1D))
        Assert.Equal(0D, Form.GetTheVatToAdd(0D, 100D))
    End Sub

    <Fact>
    Public Sub NetFromGross_AddsBackToTheGross()
        Assert.Equal(100D, Form.GetNetFromGross(20D, 120D))
        Dim net = Form.GetNetFromGross(20D, 100D)
        Assert.Equal(83.33D, net)
        Assert.Equal(16.67D, Form.GetVatFromGross(20D, 100D))
        ' Net and VAT are each rounded to pence, 83.333… to 83.33 and 16.666… to 16.67, yet they
        ' still add back to the 100 gross.
        Assert.Equal(100D, net + Form.GetVatFromGross(20D, 100D))
    End Sub

End Class
