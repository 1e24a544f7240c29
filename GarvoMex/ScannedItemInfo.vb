''' <summary>
''' Holds the values taken from an item's barcode. Each property stores and returns its value
''' unchanged, with no validation or calculation.
''' </summary>
Public Class ScannedItemInfo
    ''' <summary>
    ''' The numbers are set explicitly and do not follow declaration order; for example,
    ''' RandomWeightItemOnly is 6. Any code that compares the numeric values depends on them, so
    ''' give new members unused numbers instead of renumbering.
    ''' </summary>
    Enum scanInputTypes
        RandomWeightWithTotalPrice = 1
        RandomWeightWithWeight = 2
        RandomWeightItemOnly = 6

        Custom_Weight_And_UnitPrice = 3
        Extended_Custom_Weight_And_UnitPrice = 4
        Custom_Weight_Date_LotNumber = 5
        GS1_128 = 7
    End Enum
    Private _scanType As scanInputTypes

    Private _itemUPC As String
    Private _unitWeight As Double
    Private _unitPrice As Double
    Private _totalPrice As Double
    Private _unitUOM As Integer
    Private _LotNumber As String
    ''' <summary>
    ''' Dates that are never set stay at Date.MinValue, and the Double fields stay at 0. That makes
    ''' an unset value look the same as a real zero.
    ''' </summary>
    Private _DatePrinted As Date
    Private _ProductionDate As Date

    ''' <summary>
    ''' The type of scan read and converted into the barcode. 
    ''' </summary>
    ''' <value>The scan type from the scanInputTypesEnum.</value>
    ''' <returns>Returns the current scan type from the scanInputTypesEnum.</returns>
    Public Property scanType() As scanInputTypes
        Get
            Return _scanType
        End Get
        Set(ByVal value As scanInputTypes)
            _scanType = value
        End Set
    End Property

    ''' <summary>
    ''' The start of the actual item UPC (Universal Product Code). If this item is weighed then _Weight will also be initiated.
    ''' If this item is custom priced the _unitPrice will be initiated.
    ''' </summary>
    ''' <value>Item UPC</value>
    ''' <returns>Item UPC as a string.</returns>
    Public Property itemUPC() As String
        Get
            Return _itemUPC
        End Get
        Set(ByVal value As String)
            _itemUPC = value
        End Set
    End Property

    ''' <summary>
    ''' This is the weight of the item found in the barcode.
    ''' </summary>
    ''' <value>A double containing the weight.</value>
    ''' <returns>A double containing the weight.</returns>
    Public Property unitWeight() As Double
        Get
            Return _unitWeight
        End Get
        Set(ByVal value As Double)
            _unitWeight = value
        End Set
    End Property
    
    ''' <summary>
    ''' The price that is found on the barcode of the item.
    ''' </summary>
    ''' <value>A double containing the custom price.</value>
    ''' <returns>A double containing the custom price.</returns>
    Public Property unitPrice() As Double
        Get
            Return _unitPrice
        End Get
        Set(ByVal value As Double)
            _unitPrice = value
        End Set
    End Property

    ''' <summary>
    ''' This is the extended price which comes from a standard scale.
    ''' </summary>
    ''' <value>A double containing the price charged to the customer.</value>
    ''' <returns>A double containing the price charged to the customer.</returns>
    Public Property totalPrice() As Double
        Get
            Return _totalPrice
        End Get
        Set(ByVal value As Double)
            _totalPrice = value
        End Set
    End Property

    ''' <summary>
    ''' The calculated Unit of Measure based off of the Unit Weight and Total Price
    ''' </summary>
    Public Property unitUOM() As Integer
        Get
            Return _unitUOM
        End Get
        Set(ByVal value As Integer)
            _unitUOM = value
        End Set
    End Property

    Public Property LotNumber() As String
        Get
            Return _LotNumber
        End Get
        Set(ByVal value As String)
            _LotNumber = value
        End Set
    End Property

    Public Property DatePrinted() As Date
        Get
            Return _DatePrinted
        End Get
        Set(ByVal value As Date)
            _DatePrinted = value
        End Set
    End Property

    Public Property ProductionDate() As Date
        Get
            Return _ProductionDate
        End Get
        Set(ByVal value As Date)
            _ProductionDate = value
        End Set
    End Property


End Class
