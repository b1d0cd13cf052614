Imports System

Namespace MVVM

    ''' <summary>
    ''' Records that a view model type is shown with a given view type.
    ''' </summary>
    Public Interface IViewBinder

        ''' <summary>
        ''' binds the view model with a particular view
        ''' </summary>
        ''' <param name="viewModelType">view model type</param>
        ''' <param name="viewType">view type</param>
        Sub BindView(viewModelType As Type, viewType As Type)

    End Interface


End Namespace
