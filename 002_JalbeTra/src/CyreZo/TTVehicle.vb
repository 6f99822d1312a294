' Holds the data of one vehicle record: a vehicle type fixed at construction or changed later,
' plus plate, lane, file name, owner, revision result, acceptance date, MCTC type and
' international category. Values are kept as plain strings or enums with no validation. Every
' property can be read from anywhere. All setters except InternationalCategory are Friend, so code
' outside the assembly can change only the international category.
Namespace CyreZo
    <CLSCompliant(True)> _
    Public Class TTVehicle
        ''' <summary>
        ''' UNUSED is the first member, so it is also the value of any enVehicleType field that has
        ''' not been assigned.
        ''' </summary>
        Public Enum enVehicleType
            UNUSED
            LIGHT_VEHICLE
            MOTORBIKE
            HEAVY_VEHICLE
        End Enum
        ''' <summary>
        ''' Without an argument the type is UNUSED, and every string field starts as Nothing until
        ''' the Friend setters fill it.
        ''' </summary>
        Public Sub New()
            MyClass.VehicleTypeVar = enVehicleType.UNUSED
        End Sub
        Public Sub New(ByVal TypeVehicle As enVehicleType)
            MyClass.VehicleTypeVar = TypeVehicle
        End Sub
        Private VehicleTypeVar As enVehicleType
        Private FileNameVar As String
        Private VehicleTypeValueVar As String
        Private PlateVar As String
        Private LaneNumberVar As String
        Private ResultRevisionVar As String
        Private AcceptaceDateVar As String
        Private NameOwnerVar As String
        ''' <summary>
        ''' Holds the zero value of TTAccPreFile.enAccPreMCTCType until TypeMCTC is assigned.
        ''' </summary>
        Private MCTCTypeVar As TTAccPreFile.enAccPreMCTCType
        Private InternationalCategoryVar As String

        Public Property Type() As enVehicleType
            Get
                Return MyClass.VehicleTypeVar
            End Get
            Friend Set(ByVal Value As enVehicleType)
                MyClass.VehicleTypeVar = Value
            End Set
        End Property
        Public Property FileName() As String
            Get
                Return MyClass.FileNameVar
            End Get
            Friend Set(ByVal Value As String)
                MyClass.FileNameVar = Value
            End Set
        End Property
        ''' <summary>
        ''' Backed by VehicleTypeValueVar and stored independently of Type, so setting one never
        ''' changes the other.
        ''' </summary>
        Public Property DescriptionValue() As String
            Get
                Return MyClass.VehicleTypeValueVar
            End Get
            Friend Set(ByVal Value As String)
                MyClass.VehicleTypeValueVar = Value
            End Set
        End Property
        Public Property Plate() As String
            Get
                Return MyClass.PlateVar
            End Get
            Friend Set(ByVal Value As String)
                MyClass.PlateVar = Value
            End Set
        End Property
        Public Property LaneNumber() As String
            Get
                Return MyClass.LaneNumberVar
            End Get
            Friend Set(ByVal Value As String)
                MyClass.LaneNumberVar = Value
            End Set
        End Property
        Public Property ResultRevision() As String
            Get
                Return MyClass.ResultRevisionVar
            End Get
            Friend Set(ByVal Value As String)
                MyClass.ResultRevisionVar = Value
            End Set
        End Property
        Public Property AcceptaceDate() As String
            Get
                Return MyClass.AcceptaceDateVar
            End Get
            Friend Set(ByVal Value As String)
                MyClass.AcceptaceDateVar = Value
            End Set
        End Property
        Public Property NameOwner() As String
            Get
                Return MyClass.NameOwnerVar
            End Get
            Friend Set(ByVal Value As String)
                MyClass.NameOwnerVar = Value
            End Set
        End Property
        Public Property TypeMCTC() As TTAccPreFile.enAccPreMCTCType
            Get
                Return MyClass.MCTCTypeVar
            End Get
            Friend Set(ByVal Value As TTAccPreFile.enAccPreMCTCType)
                MyClass.MCTCTypeVar = Value
            End Set
        End Property

        ''' <summary>
        ''' This is the only property here whose setter is Public rather than Friend.
        ''' </summary>
        Public Property InternationalCategory() As String
            Get
                Return MyClass.InternationalCategoryVar
            End Get
            Set(ByVal value As String)
                MyClass.InternationalCategoryVar = value
            End Set
        End Property
    End Class
End Namespace
