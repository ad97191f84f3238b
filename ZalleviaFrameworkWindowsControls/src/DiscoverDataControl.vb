Imports System.Windows.Forms
Imports Zallevia.Framework.Application

''' <summary>
''' This class is currently being consumed by the ControlBase(Of T) class
''' This should be replaced overtime as those types of controls are changed to utilized
''' The Binder/Bindable concept.
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class DiscoverDataControl
    ''' <summary>
    ''' Only the parent form's top-level controls are scanned, and the first one implementing
    ''' IDataControl wins. Any failure, such as a control that is not a UserControl or has no parent
    ''' form, is swallowed and leaves DataControl unchanged.
    ''' </summary>
    Friend Shared Sub SetDC(ByVal BoundControl As IZalleviaControlBase)
        Try
            For Each c As Control In CType(BoundControl, UserControl).ParentForm.Controls
                If Not c.GetType.GetInterface("IDataControl") Is Nothing Then
                    BoundControl.DataControl = CType(c, IDataControl)
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Do Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Takes the DataSource of the first top-level control that matches and has a DataSource that
    ''' is not Nothing. Failures are swallowed.
    ''' </summary>
    Friend Shared Sub SetDCDataSource(ByVal DataControl As IDataControl)
        Try
            If DataControl Is Nothing Then
                Exit Sub
            End If
            For Each c As Control In CType(DataControl, UserControl).ParentForm.Controls
                If Not c.GetType.GetInterface("ZalleviaDataFieldControlBase") Is Nothing Then
                    If Not CType(c, ZalleviaDataFieldControlBase).DataSource Is Nothing Then
                        DataControl.DataSource = CType(c, ZalleviaDataFieldControlBase).DataSource
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            ' Do Nothing since we do not have a generic way
            ' of detecting the proper DataSource object at this point
        End Try
    End Sub

    ''' <summary>
    ''' Only shared members, so no instances are made.
    ''' </summary>
    Private Sub New()
    End Sub

End Class
