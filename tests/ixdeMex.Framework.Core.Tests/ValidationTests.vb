Imports System.ComponentModel
Imports ixdeMex.Framework.Core.MVVM
Imports ixdeMex.Framework.Core.Validation
Imports Xunit

Public Class ValidationTests

    ''' <summary>
    ''' ServerPage is a minimal save page with one Host property that carries a Required rule, and a
    ''' Save that only counts its calls so the tests can see whether SaveCommand reached it.
    ''' </summary>
    Private Class ServerPage
        Inherits SavePageViewModel

        Public Saved As Integer

        Public Sub New()
            ' The rule is registered in the constructor, so it applies from the first validation,
            ' including to the initial Nothing that the SaveCommand tests rely on.
            Me.RuleFor(Function(x) x.Host).Required()
        End Sub

        Private _Host As String
        Public Property Host As String
            Get
                Return _Host
            End Get
            Set(value As String)
                SetValue(_Host, value)
            End Set
        End Property

        Protected Overrides Function Save() As Task
            Saved += 1
            Return Task.CompletedTask
        End Function
    End Class

    <Fact>
    Public Sub Required_FailsOnBlankTextAndClearsOnceFilled()
        ' Three spaces count as blank, so Required fails on whitespace as well as on Nothing or
        ' empty text.
        Dim page As New ServerPage() With {.Host = "   "}
        Dim changed As New List(Of String)
        AddHandler page.ErrorsChanged, Sub(s, e) changed.Add(e.PropertyName)

        Assert.False(page.Validator.IsValid())
        Assert.True(page.HasErrors)
        Assert.Equal({"Required"}, page.GetErrors("Host").Cast(Of String)())

        page.Host = "geo.example"
        Assert.True(page.Validator.IsValid())
        Assert.False(page.HasErrors)
        ' ErrorsChanged fires once when the error appears and once when it clears, and both times
        ' it names Host.
        Assert.Equal({"Host", "Host"}, changed)
    End Sub

    <Fact>
    Public Sub DelegateRule_PassesAMissingItemWhenNullItemsAreAllowed()
        ' The third argument, per the test name, allows a missing item, so the delegate returning
        ' Nothing counts as valid instead of failing.
        Dim rule As New DelegateValidationRule(New ServerPage(), Function(x) Nothing, True)

        Assert.True(rule.Validate().IsValid)
    End Sub

    <Fact>
    Public Async Function SaveCommand_DoesNotSaveInvalidInputAndShowsTheValidationMessage() As Task
        Dim page As New ServerPage()

        ' Host is still Nothing here, so validation fails and Save must be skipped.
        Await page.SaveCommand.ExecuteAsync(Nothing)

        Assert.Equal(0, page.Saved)
        Assert.Equal("Validation error.", page.Notification.Message)
    End Function

    <Fact>
    Public Async Function SaveCommand_SavesValidInputAndAsksToClose() As Task
        Dim page As New ServerPage() With {.Host = "geo.example"}
        Dim closeRequested = False
        page.WhenCloseRequested.Subscribe(Sub(x) closeRequested = True)

        Await page.SaveCommand.ExecuteAsync(Nothing)

        Assert.Equal(1, page.Saved)
        Assert.Null(page.Notification)
        ' A successful save leaves no notification and raises a close request through the
        ' WhenCloseRequested observable.
        Assert.True(closeRequested)
    End Function

End Class
