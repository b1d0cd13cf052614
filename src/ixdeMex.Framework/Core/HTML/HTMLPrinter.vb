Imports Microsoft.Win32
Imports System.Windows.Forms

Namespace Core.HTML
   ''' <summary>
   ''' Prints an HTML string through a hidden WinForms WebBrowser: each public method records the
   ''' browser command to run and loads the HTML, and the command runs only when the browser raises
   ''' DocumentCompleted.
   ''' </summary>
   Public Class HTMLPrinter
      Implements IDisposable

      Sub New()
         MyBase.New()
      End Sub

      ''' <summary>
      ''' The browser command chosen by the last Print, PrintPreview or PageSetup call;
      ''' PerformCurrentAction runs it when loading finishes.
      ''' </summary>
      Protected _CurrentAction As Action

      Private _Browser As WebBrowser
      ''' <summary>
      ''' Creates the browser on first access and wires DocumentCompleted to OnDocumentCompleted, so
      ''' every later load triggers the pending action.
      ''' </summary>
      Protected ReadOnly Property Browser() As WebBrowser
         Get
            If _Browser Is Nothing Then
               _Browser = New WebBrowser()
               AddHandler _Browser.DocumentCompleted, AddressOf Me.OnDocumentCompleted
            End If
            Return _Browser
         End Get
      End Property

      Private _HTML As String
      Public Property HTML() As String
         Get
            Return _HTML
         End Get
         Set(ByVal value As String)
            _HTML = value
         End Set
      End Property

      Public Sub Print()
         Print(True)
      End Sub

      ''' <summary>
      ''' Chooses between the print dialog and direct printing, but nothing prints until the loaded
      ''' document completes.
      ''' </summary>
      Public Sub Print(ByVal ShowDialog As Boolean)
         If ShowDialog Then
            _CurrentAction = AddressOf Browser.ShowPrintDialog
         Else
            _CurrentAction = AddressOf Browser.Print
         End If
         LoadHTML()
      End Sub

      Public Sub PrintPreview()
         _CurrentAction = AddressOf Browser.ShowPrintPreviewDialog
         LoadHTML()
      End Sub

      Public Sub PageSetup()
         _CurrentAction = AddressOf Browser.ShowPageSetupDialog
         LoadHTML()
      End Sub

      ''' <summary>
      ''' Setting DocumentText starts the load; the pending action runs from DocumentCompleted, not
      ''' from here.
      ''' </summary>
      Protected Sub LoadHTML()
         Browser.DocumentText = Me.HTML
      End Sub

      ''' <summary>
      ''' Blanks the Internet Explorer page setup header and footer in the current user's registry
      ''' while the action runs, then restores them.
      ''' </summary>
      Protected Sub PerformCurrentAction()
         If Not _CurrentAction Is Nothing Then
            Dim PageSetup As String = "Software\Microsoft\Internet Explorer\PageSetup"

            Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(PageSetup, True)
               If Not k Is Nothing Then
                  ' Saves the old values first; a value that does not exist reads as Nothing.
                  Dim DefaultHdr As String = CStr(k.GetValue("header"))
                  Dim DefaultFtr As String = CStr(k.GetValue("footer"))

                  Try
                     k.SetValue("header", "")
                     k.SetValue("footer", "")

                     ' The action runs while the header and footer are blank, so they are cleared
                     ' before it and put back after it.
                     _CurrentAction.Invoke()
                  Finally
                     ' The Finally block restores the values even if the action throws; a value
                     ' that did not exist before is deleted rather than left blank.
                     If Not DefaultHdr Is Nothing Then
                        k.SetValue("header", DefaultHdr)
                     Else
                        k.DeleteValue("header", False)
                     End If
                     If Not DefaultFtr Is Nothing Then
                        k.SetValue("footer", DefaultFtr)
                     Else
                        k.DeleteValue("footer", False)
                     End If
                  End Try
               Else
                  ' Without the registry key the action still runs, with whatever header and
                  ' footer the browser uses by default.
                  Console.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " - HTMLPrinter: Could Not Remove Header and Footer")
                  _CurrentAction.Invoke()
               End If
            End Using
         End If
      End Sub

#Region " Event Handling "

      Private Sub OnDocumentCompleted(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs)
         PerformCurrentAction()
      End Sub

#End Region

#Region " IDisposable Support "
      Private disposedValue As Boolean = False        ' To detect redundant calls

      ' IDisposable
      Protected Overridable Sub Dispose(ByVal disposing As Boolean)
         ' Disposes the browser only on the first call and only if it was ever created; later
         ' calls just set the flag again.
         If Not Me.disposedValue AndAlso Not (_Browser Is Nothing) Then
            _Browser.Dispose()
         End If
         Me.disposedValue = True
      End Sub

      ' This code added by Visual Basic to correctly implement the disposable pattern.
      Public Sub Dispose() Implements IDisposable.Dispose
         ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
         Dispose(True)
         GC.SuppressFinalize(Me)
      End Sub
#End Region

   End Class

End Namespace
