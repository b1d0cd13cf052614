Imports System.Runtime.CompilerServices

Namespace Core.UI
''' <summary>
'''   Extension module for UI (user interface) objects. This extension
'''   Aims to make the UI layer thinner and more maintainable.
''' </summary>
''' <remarks></remarks>
Public Module ControlHelper
  ''' <summary>
  '''   Gets a collectino of all controls on a winform from an object passed in.
  '''   Return collection can be limited by type (textbox, label, etc...)
  ''' </summary>
  ''' <param name="form">Winform to collect all controls from.</param>
  ''' <param name="limitByType">Limit collection output of controls to a specific type (label, textbox)</param>
  ''' <returns>list of controls matching criteria found</returns>
  ''' <remarks></remarks>
  <Extension()> _
  Public Function GetControls(form As Control, Optional limitByType As Type = Nothing) As List(Of Control)

    Dim controlOutput As New List(Of Control)
    For Each cntrl In form.Controls
      controlOutput.AddRange(GetControls(CType(cntrl, Control), limitByType))
      If limitByType Is Nothing OrElse limitByType.IsInstanceOfType(cntrl) Then
        controlOutput.Add(CType(cntrl, Control))
      End If
    Next
    Return controlOutput

  End Function

  ''' <summary>
  '''   Gets a collectino of all controls on a winform from an object passed in.
  '''   Return collection can be limited by type (textbox, label, etc...)
  ''' </summary>
  ''' <typeparam name="limitByType">Limit collection output of controls to a specific type (label, textbox)</typeparam>
  ''' <param name="form">Winform to collect all controls from.</param>
  ''' <returns>list of controls matching criteria found</returns>
  ''' <remarks></remarks>
  <Extension()> _
  Public Function GetControls(Of limitByType)(form As Control) As List(Of Control)

    Dim controlOutput As New List(Of Control)
    For Each cntrl In form.Controls
      controlOutput.AddRange(GetControls(Of limitByType)(CType(cntrl, Control)))
      If TypeOf cntrl Is limitByType Then
        controlOutput.Add(CType(cntrl, Control))
      End If
    Next
    Return controlOutput

  End Function

End Module


Public Class CrossThreadUpdates

  ''' <summary>
  ''' Updates the passed control on a cross thread operation.
  ''' </summary>
  ''' <param name="NewControlText">The new control text.</param>
  ''' <param name="NewForeColor">The new fore color.</param>
  ''' <param name="NewBackColor">The new back color.</param>
  ''' <param name="ControlToUpdate">The control to update.</param>
  Public Shared Sub UpdateControl( _
      ByVal NewControlText As String, _
      ByVal NewForeColor As System.Drawing.Color, _
      ByVal NewBackColor As Drawing.Color, _
      ByVal ControlToUpdate As Control)

    ControlToUpdate.BeginInvoke( _
                                 New UpdateControlValueDelegate(AddressOf UpdateControlValue), _
                                 New Object() {NewControlText, NewForeColor, NewBackColor, ControlToUpdate})

  End Sub

  ''' <summary>
  ''' Updates the passed control on a cross thread operation.
  ''' </summary>
  ''' <param name="NewControlText">The new control text.</param>
  ''' <param name="NewForeColor">The new fore color.</param>
  ''' <param name="NewBackColor">The new back color.</param>
  ''' <param name="ControlToUpdate">The control to update.</param>
  ''' 
  Protected Shared Sub UpdateControlValue( _
      ByVal NewControlText As String, _
      ByVal NewForeColor As System.Drawing.Color, _
      ByVal NewBackColor As Drawing.Color, _
      ByVal ControlToUpdate As Control)

    ControlToUpdate.Text = NewControlText
    ControlToUpdate.ForeColor = NewForeColor
    ControlToUpdate.BackColor = NewBackColor

  End Sub

  ''' <summary>
  ''' Updates a control's text on a cross-thread operation.
  ''' </summary>
  ''' <param name="NewControlTextValue">The new control value.</param>
  ''' <param name="ControlToUpdate">The control to update.</param>
  ''' 
  Public Shared Sub UpdateControlText(ByVal NewControlTextValue As String, ByVal ControlToUpdate As Control)

    ControlToUpdate.BeginInvoke( _
                                 New UpdateControlTextValueDelegate(AddressOf UpdateControlTextValue), _
                                 New Object() {NewControlTextValue, ControlToUpdate})

  End Sub

  Protected Shared Sub UpdateControlTextValue(ByVal NewControlTextValue As String, ByVal ControlToUpdate As Control)
    ControlToUpdate.Text = NewControlTextValue
  End Sub

  Public Shared Sub AppendControlText(ByVal TextToAppend As String, ByVal ControlToUpdate As Control)

    ControlToUpdate.BeginInvoke( _
                                 New AppendControlTextValueDelegate(AddressOf AppendControlTextValue), _
                                 New Object() {TextToAppend, ControlToUpdate})

  End Sub

  Protected Shared Sub AppendControlTextValue(ByVal TextToAppend As String, ByVal ControlToUpdate As Control)
    ControlToUpdate.Text = ControlToUpdate.Text & TextToAppend
    If TypeOf ControlToUpdate Is TextBox Then
      Dim tbTest As TextBox = DirectCast(ControlToUpdate, TextBox)
      tbTest.SelectionStart = tbTest.TextLength
      tbTest.ScrollToCaret()
    End If
  End Sub

  Public Shared Sub UpdateControlCheckedStatus(ByVal NewCheckedValue As Boolean, ByVal ControlToUpdate As CheckBox)
    ControlToUpdate.BeginInvoke( _
                                 New UpdateControlCheckedValueDelegate(AddressOf UpdateControlCheckedValue), _
                                 New Object() {NewCheckedValue, ControlToUpdate})

  End Sub

  Protected Shared Sub UpdateControlCheckedValue(ByVal NewCheckedValue As Boolean, ByVal ControlToUpdate As CheckBox)
    ControlToUpdate.Checked = NewCheckedValue
  End Sub

  Public Shared Sub RedrawControl(ByVal ControlToRedraw As Control)
    Dim tmp As Object = ControlToRedraw
    ControlToRedraw.BeginInvoke(New RedrawControlDelegate(AddressOf RedrawControlNow), New Object() {tmp})
  End Sub

  Protected Shared Sub RedrawControlNow(ByVal ControlToRedraw As Control)
    ControlToRedraw.Refresh()
  End Sub

  Private Delegate Sub UpdateControlValueDelegate(ByVal NewControlText As String, ByVal NewForeColor As System.Drawing.Color, ByVal NewBackColor As Drawing.Color, ByVal ControlToUpdate As Control)
  Private Delegate Sub UpdateControlCheckedValueDelegate(ByVal NewCheckedValue As Boolean, ByVal ControlToUpdate As CheckBox)
  Private Delegate Sub UpdateControlTextValueDelegate(ByVal NewControlTextValue As String, ByVal ControlToUpdate As Control)
  Private Delegate Sub AppendControlTextValueDelegate(ByVal TextToAppend As String, ByVal ControlToUpdate As Control)
  Private Delegate Sub RedrawControlDelegate(ByVal ControlToRedraw As Control)

End Class
End Namespace
