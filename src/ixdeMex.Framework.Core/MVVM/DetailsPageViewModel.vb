' Holds one detail item of type T for a page and keeps it in step with navigation. Navigation
' requests whose Context is the constructor's context become Details. Each change of Details
' updates HasDetails and hands the previous value to PairWithPrevious, DeactivatePrevious and
' NavigateFromPrevious. A close request from the current details clears Details, and navigation
' requests raised by the details are passed on through Navigate. The _IsInternalUpdate flag links
' the first and last subscriptions.
Imports System.Reactive
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Navigation
Imports DynamicData.Binding

Namespace MVVM

   Public Class DetailsPageViewModel(Of T As Class)
      Inherits PageViewModel
      Implements ICanNavigateFrom

      Public Sub New(navigationContext As NavigationContext)
         MyBase.New(Nothing)
         '' Automatically track the item in the NavigationContext
         Me.WhenNavigateRequested.
            Where(Function(x) x.Context Is navigationContext AndAlso Not _IsInternalUpdate).
            GetTargetInstance(Of T) _
            .Subscribe(Sub(x) Details = x).
            DisposeWith(Me)

         '' Track if T has a value
         Me.WhenValueChanged(Function(x) x.Details) _
               .Do(Sub(x) HasDetails = x IsNot Nothing) _
               .PairWithPrevious _
               .DeactivatePrevious _
               .NavigateFromPrevious.
               Subscribe.
            DisposeWith(Me)

         '' Navigate From if T closes (Or another new IPage is set)
         Me.WhenValueChanged(Function(x) x.Details) _
                     .Cast(Of IPage)() _
                     .Select(Function(x) If(x Is Nothing, System.Reactive.Linq.Observable.Empty(Of IPage)(), x.WhenCloseRequested())) _
            .Switch _
            .Subscribe(Sub(x) Details = Nothing).
         DisposeWith(Me)

         ' Switch listens only to the current details' requests. The flag is set just around
         ' Navigate so that the first subscription skips the request being passed on and does not
         ' assign Details from it.
         Me.WhenValueChanged(Function(x) x.Details) _
            .Select(Function(x) TryCast(x, INavigate)) _
            .Select(Function(x) If(x Is Nothing, System.Reactive.Linq.Observable.Empty(Of NavigationRequest)(), x.WhenNavigateRequested)) _
            .Switch _
            .Do(Sub() _IsInternalUpdate = True) _
            .Do(Sub(x) Navigate(x)) _
            .Do(Sub() _IsInternalUpdate = False) _
            .Subscribe() _
            .DisposeWith(Me)
      End Sub

      ''' <summary>
      ''' True only while a request from Details is being forwarded. The context filter in the
      ''' constructor reads it.
      ''' </summary>
      Private _IsInternalUpdate As Boolean

      Private _Details As T
      Public Property Details As T
         Get
            Return _Details
         End Get
         Set(value As T)
            Me.SetValue(_Details, value, Nothing, "Details", False)
         End Set
      End Property

      Private _HasDetails As Boolean
      Public Property HasDetails As Boolean
         Get
            Return _HasDetails
         End Get
         Private Set(value As Boolean)
            Me.SetValue(_HasDetails, value, Nothing, "HasDetails", False)
         End Set
      End Property

      ''' <summary>
      ''' Lets the details decide when they implement ICanNavigateFrom. With no details or any other
      ''' type, the result is True.
      ''' </summary>
      Public Function CanNavigateFromAsync() As Task(Of Boolean) Implements ICanNavigateFrom.CanNavigateFromAsync
         If TypeOf Details Is ICanNavigateFrom Then
            Return DirectCast(Details, ICanNavigateFrom).CanNavigateFromAsync
         Else
            Return Task.FromResult(True)
         End If
      End Function

   End Class
End Namespace
