' Abstract base for reinforcement ratio calculations: subclasses implement RohCalculation to fill
' the protected ratio fields, and the IRho getters return those fields rounded to three decimals.
' Saving to and loading from XML is left wholly to subclasses, and change notifications carry the
' runtime type name as a prefix.
Option Explicit On
Option Infer Off
Imports System.ComponentModel
Imports System.Xml
Imports SOLRITO.Contracts
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Measurement

<Serializable()> _
Public MustInherit Class RhoCalculationBase
    Implements IRho

#Region "Felder"
    'symmetrisch
    Protected m_dm As Linear = Linear.Create()
    'unsymmetrisch
    Protected m_dmY As Linear = Linear.Create()

    'safety reinforcement
    Protected m_Roh As Double
    Protected m_RohX As Double
    Protected m_RohY As Double
#End Region
#Region "Eigenschaften"

    ''' <summary>
    ''' Subclasses compute m_Roh, m_RohX and m_RohY here; until then these fields hold the Double
    ''' default of 0.
    ''' </summary>
    Public MustOverride Sub RohCalculation()

    ''' <summary>
    ''' Default property, so an instance indexed by a unit, such as obj(Linear.mm), reads or writes
    ''' dm in that unit.
    ''' </summary>
    Default Public Property dm(ByVal unit As Measurement.MeasurementUnit(Of Linear)) As Double
        Get
            Return m_dm(unit)
        End Get
        Set(ByVal value As Double)
            If m_dm(unit) <> value Then
                m_dm(unit) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same unit-indexed access for m_dmY, but it is not the default property, so it must be called
    ''' by name.
    ''' </summary>
    Public Property dmY(ByVal unit As Measurement.MeasurementUnit(Of Linear)) As Double
        Get
            Return m_dmY(unit)
        End Get
        Set(ByVal value As Double)
            If m_dmY(unit) <> value Then
                m_dmY(unit) = value
            End If
        End Set
    End Property

#End Region

    Public Function GetRoh() As Double Implements SOLRITO.Contracts.IRho.GetRoh
        ' Math.Round to three decimals with the default to-even midpoint rule, e.g. 1.23456
        ' becomes 1.235.
        Return System.Math.Round(m_Roh, 3)
    End Function

    Public Function GetRohX() As Double Implements SOLRITO.Contracts.IRho.GetRohX
        Return System.Math.Round(m_RohX, 3)
    End Function

    Public Function GetRohY() As Double Implements SOLRITO.Contracts.IRho.GetRohY
        Return System.Math.Round(m_RohY, 3)
    End Function

    Public MustOverride Function GetXMLValues() As String Implements SellaVia.Data.IDataXMLValues.GetXMLValues

    Public MustOverride Sub SetXMLValues(xmlNode As System.Xml.XmlNode) Implements SellaVia.Data.IDataXMLValues.SetXMLValues

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(ByVal info As String)
        ' The prefix is the runtime type's name, so a subclass raising "dm" sends "<subclass
        ' name>.dm".
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Format("{0}.{1}", Me.[GetType]().Name, info)))
    End Sub
    Protected Sub OnPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub
End Class
