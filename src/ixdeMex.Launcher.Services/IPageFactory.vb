' Builds a PageViewModel for a given page Type.
Imports ixdeMex.Framework.Core.MVVM

Namespace ixdeMex.Launcher.Services

  Public Interface IPageFactory

    Function Create(pageType As Type) As PageViewModel

  End Interface

End Namespace
