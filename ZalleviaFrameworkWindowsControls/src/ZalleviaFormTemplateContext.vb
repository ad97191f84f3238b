Option Explicit On

Imports System.ComponentModel
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.ExceptionManagement

#Region "ZalleviaFormTemplateContext class"
''' <summary>
''' Summary of ZalleviaFormTemplateContext.
''' </summary>
''' <remarks>
''' The ZalleviaFormTemplateContext contains a fully populated GenericEntity object.
''' Form Components that inherit from <see cref="FormComponent">FormComponent</see>
''' are expected to use the "current GE" within the current context exposed by the
''' ZalleviaFormTemplateContext object to which they are given access during the configuration
''' process.
''' See the FormComponent class for additional information on the configuration process.
''' </remarks>    
Public Class ZalleviaFormTemplateContext
    Inherits ZalleviaContext

    ' The GenericEntity object
    Private m_GE As ZalleviaGenericEntityBase

    ''' <summary>
    ''' Create an ZalleviaFormTemplateContext class.
    ''' </summary>
    ''' <param name="GE">The associated GenericEntity from which
    ''' the typed ZalleviaFormTemplateContext is derived</param>
    Public Sub New(ByVal GE As ZalleviaGenericEntityBase)
        ' Assigned to the field directly, so construction raises no GEChanged.
        m_GE = GE
    End Sub


    ''' <summary>
    ''' Create an ZalleviaFormTemplateContext class.
    ''' </summary>
    ''' <param name="GE">The associated GenericEntity from which
    ''' the typed ZalleviaFormTemplateContext is derived.</param>
    ''' <param name="Coordinator">The ZalleviaMessageCoordinator from the
    ''' applicable exposing object.</param>
    Public Sub New(ByVal GE As ZalleviaGenericEntityBase, ByVal Coordinator As ZalleviaMessageCoordinator)
        ' VB requires the base constructor call first; the entity is stored afterwards, so
        ' construction never raises GEChanged.
        MyBase.New(Coordinator)
        m_GE = GE
    End Sub

    ''' <summary>
    ''' Create an ZalleviaFormTemplateContext class. 
    ''' </summary>
    Public Sub New()
        ' GE stays Nothing until assigned through the property, and that first assignment
        ' raises GEChanged with OldGE = Nothing.
        MyBase.new()
    End Sub

    ''' <summary>
    ''' The GenericEntity object
    ''' </summary>
    Public Property GE() As ZalleviaGenericEntityBase
        Get
            GE = m_GE
        End Get
        Set(ByVal Value As ZalleviaGenericEntityBase)
            ' Reference comparison: assigning the instance already held is a no-op and raises
            ' no GEChanged, so handlers fire only when the entity really changes.
            If Value Is m_GE Then Exit Property
            ' Captured before the overwrite so the event arguments carry both entities;
            ' replacing A with B raises OldGE = A and NewGE = B.
            Dim geOld As ZalleviaGenericEntityBase = m_GE
            m_GE = Value
            OnGEChanged(New GEChangedArgs(geOld, m_GE))
        End Set
    End Property

    ''' <summary>
    ''' Raises the GEChanged event.
    ''' </summary>
    ''' <param name="e">Argument for the event.</param>
    Protected Overridable Sub OnGEChanged(ByVal e As GEChangedArgs)
        ' Overrides must call this base method, or GEChanged is never raised to listeners.
        RaiseEvent GEChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Event that will be raised when the GE property changes value.
    ''' </summary>
    Public Event GEChanged(ByVal sender As Object, ByVal e As GEChangedArgs)

    ''' <summary>
    ''' Arguments to be used during the OnGEChanged event.
    ''' </summary>
    Public Class GEChangedArgs
        Inherits EventArgs

        ''' <summary>
        ''' Set only in the constructor; the arguments cannot change once raised.
        ''' </summary>
        Private m_geOld As ZalleviaGenericEntityBase
        Private m_geNew As ZalleviaGenericEntityBase

        ''' <summary>
        ''' Initializes a new instance of GEChangedArgs.
        ''' </summary>
        ''' <param name="OldGE">The GE that was replaced.</param>
        ''' <param name="NewGE">The new GE.</param>
        Public Sub New(ByVal OldGE As ZalleviaGenericEntityBase, ByVal NewGE As ZalleviaGenericEntityBase)
            m_geOld = OldGE
            m_geNew = NewGE
        End Sub

        ''' <summary>
        ''' The value of the GE that was replaced.
        ''' </summary>
        Public ReadOnly Property OldGE() As ZalleviaGenericEntityBase
            Get
                Return m_geOld
            End Get
        End Property

        ''' <summary>
        ''' The value of the new GE.
        ''' </summary>
        Public ReadOnly Property NewGE() As ZalleviaGenericEntityBase
            Get
                Return m_geNew
            End Get
        End Property
    End Class
End Class
#End Region
