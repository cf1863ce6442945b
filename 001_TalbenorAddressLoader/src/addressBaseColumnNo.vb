' Maps each addressBase data format to the position of every known field in its records, so
' FormAero code can read a field without knowing the layout of the format in hand. The constructor
' fills the integer positions from one Select Case branch, and the read-only properties return
' them unchanged; a position left at -1 means the format has no such field. The two premium
' branches also fill a set of text column names, which every other format leaves empty. There are
' no setters, so nothing changes after construction.
Imports Talbenor.AddressLoader.Enums

Partial Public Class FormAero
    Inherits System.Windows.Forms.Form

    Partial Private Class addressBaseColumnNo
        'Use -1 to indicate data for that data column isn't present.
        Private _change_type As Integer = -1
        ''' <summary>
        ''' Positions are plain integers with no bounds check here; a caller indexing a record with
        ''' one must first rule out -1 and make sure the record has that many fields.
        ''' </summary>
        Private _x_coordinate As Integer = -1
        Private _y_coordinate As Integer = -1
        ''' <summary>
        ''' The sao and pao groups are set only by the plus and plus_v2 branches; standard and
        ''' premium formats leave all ten at -1.
        ''' </summary>
        Private _sao_start_number As Integer = -1
        Private _sao_start_suffix As Integer = -1
        Private _sao_end_number As Integer = -1
        Private _sao_end_suffix As Integer = -1
        Private _sao_text As Integer = -1
        Private _pao_start_number As Integer = -1
        Private _pao_start_suffix As Integer = -1
        Private _pao_end_number As Integer = -1
        Private _pao_end_suffix As Integer = -1
        Private _pao_text As Integer = -1
        Private _building_name As Integer = -1
        Private _sub_building_name As Integer = -1
        ''' <summary>
        ''' street_description, town_name, locality_name, postcode_locator, administrative_area and
        ''' organisation are filled only for the plus formats. organisation is a separate position
        ''' from organisation_name, for example 16 against 15 in plus.
        ''' </summary>
        Private _street_description As Integer = -1
        Private _town_name As Integer = -1
        Private _postal_town As Integer = -1
        Private _postcode As Integer = -1
        Private _organisation_name As Integer = -1
        Private _organisation As Integer = -1
        Private _department_name As Integer = -1
        Private _dependent_thoroughfare_name As Integer = -1
        Private _thoroughfare_name As Integer = -1
        Private _double_dependent_locality As Integer = -1
        Private _dependent_locality As Integer = -1
        Private _locality_name As Integer = -1
        Private _postcode_locator As Integer = -1
        Private _administrative_area As Integer = -1
        ''' <summary>
        ''' latitude and longitude are set only for standard_v2 (18 and 19) and plus_v2 (9 and 10).
        ''' </summary>
        Private _latitude As Integer = -1
        Private _longitude As Integer = -1
        ''' <summary>
        ''' building_number is assigned by every listed format except plus.
        ''' </summary>
        Private _building_number As Integer = -1
        ''' <summary>
        ''' The four street end-point positions are set only by the premium branches.
        ''' </summary>
        Private _street_start_x_coordinate As Integer = -1
        Private _street_start_y_coordinate As Integer = -1
        Private _street_end_x_coordinate As Integer = -1
        Private _street_end_y_coordinate As Integer = -1
        ''' <summary>
        ''' Holds the result of FormAero.definitiveFormatName; this is the only field set even when
        ''' the format matches no branch.
        ''' </summary>
        Private _formatName As String = ""

        ''' <summary>
        ''' Unlike the fields above, these hold column names rather than positions, and an empty
        ''' string rather than -1 marks them as absent.
        ''' </summary>
        Private _if_lpi_Organisation As String = ""
        Private _if_lpi_Sao_Start_Number As String = ""
        Private _if_lpi_Sao_Start_Suffix As String = ""
        Private _if_lpi_Sao_End_Number As String = ""
        Private _if_lpi_Sao_End_Suffix As String = ""
        Private _if_lpi_Sao_Text As String = ""
        Private _if_lpi_Pao_Start_Number As String = ""
        Private _if_lpi_Pao_Start_Suffix As String = ""
        Private _if_lpi_Pao_End_Number As String = ""
        Private _if_lpi_Pao_End_Suffix As String = ""
        Private _if_lpi_Pao_Text As String = ""
        Private _if_lpi_Street_Descriptor As String = ""
        Private _if_lpi_Street_Locality As String = ""
        Private _if_lpi_Street_Town As String = ""
        Private _if_lpi_Blpu_Postcode As String = ""

        ''' <summary>
        ''' Only one branch runs. With no Case Else, an addressBase value not listed leaves every
        ''' position at -1 and every name empty, while formatName is still set because it is
        ''' computed before the Select.
        ''' </summary>
        Public Sub New(ByVal dataFormat As addressBase)
            _formatName = FormAero.definitiveFormatName(dataFormat)
            Select Case dataFormat
                ' In standard records building_name comes before sub_building_name (6 then 7), and
                ' change_type follows the coordinates at 19.
                Case addressBase.standard
                    _change_type = 19
                    _x_coordinate = 16
                    _y_coordinate = 17
                    _department_name = 4
                    _organisation_name = 3
                    _building_name = 6
                    _sub_building_name = 7
                    _building_number = 8
                    _dependent_thoroughfare_name = 9
                    _thoroughfare_name = 10
                    _postal_town = 11
                    _double_dependent_locality = 12
                    _dependent_locality = 13
                    _postcode = 14

                ' standard_v2 keeps most standard positions, but it swaps the building pair
                ' (building_name 7, sub_building_name 6), moves change_type from 19 to 22 and adds
                ' latitude and longitude at 18 and 19.
                Case addressBase.standard_v2
                    _change_type = 22
                    _x_coordinate = 16
                    _y_coordinate = 17

                    _department_name = 4
                    _organisation_name = 3
                    _building_name = 7
                    _sub_building_name = 6
                    _building_number = 8
                    _dependent_thoroughfare_name = 9
                    _thoroughfare_name = 10
                    _postal_town = 11
                    _double_dependent_locality = 12
                    _dependent_locality = 13
                    _postcode = 14
                    _latitude = 18
                    _longitude = 19

                ' plus spreads fields more widely: change_type is near the front at 2, the sao
                ' block runs from 21 to 25, the pao block from 27 to 31, and the street, locality
                ' and town fields from 46 to 61. building_number is not assigned, so it stays -1
                ' here.
                Case addressBase.plus
                    _change_type = 2
                    _x_coordinate = 7
                    _y_coordinate = 8

                    _sao_start_number = 21
                    _sao_start_suffix = 22
                    _sao_end_number = 23
                    _sao_end_suffix = 24
                    _sao_text = 25

                    _pao_start_number = 27
                    _pao_start_suffix = 28
                    _pao_end_number = 29
                    _pao_end_suffix = 30
                    _pao_text = 31

                    _building_name = 19
                    _sub_building_name = 20
                    _street_description = 46
                    _town_name = 57
                    _postal_town = 59
                    _postcode = 60
                    _organisation_name = 15
                    _organisation = 16
                    _department_name = 17
                    _dependent_thoroughfare_name = 48
                    _thoroughfare_name = 49
                    _double_dependent_locality = 52
                    _dependent_locality = 53
                    _locality_name = 54
                    _postcode_locator = 61
                    _administrative_area = 58

                ' plus_v2 shifts most plus positions by three; for example sao_start_number goes
                ' from 21 to 24 and street_description from 46 to 49. postcode and
                ' postcode_locator move by four (60 to 64, 61 to 65), and the organisation trio
                ' moves by two (15-17 to 17-19). plus_v2 also gains building_number at 23 and
                ' latitude and longitude at 9 and 10.
                Case addressBase.plus_v2
                    _change_type = 2
                    _x_coordinate = 7
                    _y_coordinate = 8

                    _sao_start_number = 24
                    _sao_start_suffix = 25
                    _sao_end_number = 26
                    _sao_end_suffix = 27
                    _sao_text = 28

                    _pao_start_number = 30
                    _pao_start_suffix = 31
                    _pao_end_number = 32
                    _pao_end_suffix = 33
                    _pao_text = 34

                    _building_name = 22
                    _sub_building_name = 21
                    _building_number = 23

                    _street_description = 49
                    _town_name = 60
                    _postal_town = 62
                    _postcode = 64
                    _organisation_name = 17
                    _organisation = 18
                    _department_name = 19
                    _dependent_thoroughfare_name = 51
                    _thoroughfare_name = 52
                    _double_dependent_locality = 55
                    _dependent_locality = 56
                    _locality_name = 57
                    _postcode_locator = 65
                    _administrative_area = 61

                    _latitude = 9
                    _longitude = 10

                ' premium puts change_type at 1 and the address fields from organisation_name at 6
                ' to postcode at 16, with the street start and end points at 15 to 18. It is the
                ' first branch that also fills the if_lpi names.
                Case addressBase.premium
                    _change_type = 1
                    _x_coordinate = 8
                    _y_coordinate = 9
                    _organisation_name = 6
                    _department_name = 7
                    _sub_building_name = 8
                    _building_name = 9
                    _building_number = 10
                    _dependent_thoroughfare_name = 11
                    _thoroughfare_name = 12
                    _double_dependent_locality = 13
                    _dependent_locality = 14
                    _postal_town = 15
                    _postcode = 16

                    _street_start_x_coordinate = 15
                    _street_start_y_coordinate = 16
                    _street_end_x_coordinate = 17
                    _street_end_y_coordinate = 18

                    ' These are field names, not positions, covering organisation, the sao and pao
                    ' parts, the street descriptor parts and the postcode locator.
                    _if_lpi_Organisation = "organisation_organisation_name"

                    _if_lpi_Sao_Start_Number = "lpi_sao_start_number"
                    _if_lpi_Sao_Start_Suffix = "lpi_sao_start_suffix"
                    _if_lpi_Sao_End_Number = "lpi_sao_end_number"
                    _if_lpi_Sao_End_Suffix = "lpi_sao_end_suffix"
                    _if_lpi_Sao_Text = "lpi_sao_text"

                    _if_lpi_Pao_Start_Number = "lpi_pao_start_number"
                    _if_lpi_Pao_Start_Suffix = "lpi_pao_start_suffix"
                    _if_lpi_Pao_End_Number = "lpi_pao_end_number"
                    _if_lpi_Pao_End_Suffix = "lpi_pao_end_suffix"
                    _if_lpi_Pao_Text = "lpi_pao_text"

                    _if_lpi_Street_Descriptor = "street_descriptor_street_description"
                    _if_lpi_Street_Locality = "street_descriptor_locality_name"
                    _if_lpi_Street_Town = "street_descriptor_town_name"

                    _if_lpi_Blpu_Postcode = "blpu_postcode_locator"

                ' premium_v2 moves organisation_name through postcode down by one (6 becomes 5,
                ' and so on up to 16 becoming 15). It keeps the coordinates at 8 and 9 and the
                ' street start at 15 and 16, and moves the street end from 17/18 to 19/20.
                Case addressBase.premium_v2
                    _change_type = 1
                    _x_coordinate = 8
                    _y_coordinate = 9
                    _organisation_name = 5
                    _department_name = 6
                    _sub_building_name = 7
                    _building_name = 8
                    _building_number = 9
                    _dependent_thoroughfare_name = 10
                    _thoroughfare_name = 11
                    _double_dependent_locality = 12
                    _dependent_locality = 13
                    _postal_town = 14
                    _postcode = 15

                    _street_start_x_coordinate = 15
                    _street_start_y_coordinate = 16
                    _street_end_x_coordinate = 19
                    _street_end_y_coordinate = 20

                    _if_lpi_Organisation = "organisation_organisation_name"

                    _if_lpi_Sao_Start_Number = "lpi_sao_start_number"
                    _if_lpi_Sao_Start_Suffix = "lpi_sao_start_suffix"
                    _if_lpi_Sao_End_Number = "lpi_sao_end_number"
                    _if_lpi_Sao_End_Suffix = "lpi_sao_end_suffix"
                    _if_lpi_Sao_Text = "lpi_sao_text"

                    _if_lpi_Pao_Start_Number = "lpi_pao_start_number"
                    _if_lpi_Pao_Start_Suffix = "lpi_pao_start_suffix"
                    _if_lpi_Pao_End_Number = "lpi_pao_end_number"
                    _if_lpi_Pao_End_Suffix = "lpi_pao_end_suffix"
                    _if_lpi_Pao_Text = "lpi_pao_text"

                    _if_lpi_Street_Descriptor = "street_descriptor_street_description"
                    ' This is the only if_lpi name that differs from premium:
                    ' street_descriptor_locality here against street_descriptor_locality_name
                    ' there, so code matching columns by these names sees different text for the
                    ' two premium formats.
                    _if_lpi_Street_Locality = "street_descriptor_locality"
                    _if_lpi_Street_Town = "street_descriptor_town_name"

                    _if_lpi_Blpu_Postcode = "blpu_postcode_locator"
            End Select
        End Sub

        ''' <summary>
        ''' Each Integer property returns its field exactly as the constructor left it; -1 means the
        ''' current format has no such field.
        ''' </summary>
        Public ReadOnly Property change_type() As Integer
            Get
                Return _change_type
            End Get
        End Property

        Public ReadOnly Property x_coordinate() As Integer
            Get
                Return _x_coordinate
            End Get
        End Property

        Public ReadOnly Property y_coordinate() As Integer
            Get
                Return _y_coordinate
            End Get
        End Property

        ''' <summary>
        ''' Set only for plus (sao_start_number through sao_text at 21 to 25) and plus_v2 (24 to
        ''' 28).
        ''' </summary>
        Public ReadOnly Property sao_start_number() As Integer
            Get
                Return _sao_start_number
            End Get
        End Property

        Public ReadOnly Property sao_start_suffix() As Integer
            Get
                Return _sao_start_suffix
            End Get
        End Property

        Public ReadOnly Property sao_end_number() As Integer
            Get
                Return _sao_end_number
            End Get
        End Property

        Public ReadOnly Property sao_end_suffix() As Integer
            Get
                Return _sao_end_suffix
            End Get
        End Property

        Public ReadOnly Property sao_text() As Integer
            Get
                Return _sao_text
            End Get
        End Property

        ''' <summary>
        ''' Set only for plus (pao_start_number through pao_text at 27 to 31) and plus_v2 (30 to
        ''' 34).
        ''' </summary>
        Public ReadOnly Property pao_start_number() As Integer
            Get
                Return _pao_start_number
            End Get
        End Property

        Public ReadOnly Property pao_start_suffix() As Integer
            Get
                Return _pao_start_suffix
            End Get
        End Property

        Public ReadOnly Property pao_end_number() As Integer
            Get
                Return _pao_end_number
            End Get
        End Property

        Public ReadOnly Property pao_end_suffix() As Integer
            Get
                Return _pao_end_suffix
            End Get
        End Property

        Public ReadOnly Property pao_text() As Integer
            Get
                Return _pao_text
            End Get
        End Property

        ''' <summary>
        ''' The building pair changes order between versions: building_name/sub_building_name are
        ''' 6/7 in standard, 7/6 in standard_v2, 19/20 in plus, 22/21 in plus_v2, 9/8 in premium and
        ''' 8/7 in premium_v2.
        ''' </summary>
        Public ReadOnly Property building_name() As Integer
            Get
                Return _building_name
            End Get
        End Property

        Public ReadOnly Property sub_building_name() As Integer
            Get
                Return _sub_building_name
            End Get
        End Property

        Public ReadOnly Property street_description() As Integer
            Get
                Return _street_description
            End Get
        End Property

        Public ReadOnly Property town_name() As Integer
            Get
                Return _town_name
            End Get
        End Property

        Public ReadOnly Property postal_town() As Integer
            Get
                Return _postal_town
            End Get
        End Property

        ''' <summary>
        ''' For example, postcode returns 14 for standard and standard_v2, 60 for plus, 64 for
        ''' plus_v2, 16 for premium and 15 for premium_v2.
        ''' </summary>
        Public ReadOnly Property postcode() As Integer
            Get
                Return _postcode
            End Get
        End Property

        Public ReadOnly Property organisation_name() As Integer
            Get
                Return _organisation_name
            End Get
        End Property

        Public ReadOnly Property organisation() As Integer
            Get
                Return _organisation
            End Get
        End Property

        Public ReadOnly Property department_name() As Integer
            Get
                Return _department_name
            End Get
        End Property

        Public ReadOnly Property dependent_thoroughfare_name() As Integer
            Get
                Return _dependent_thoroughfare_name
            End Get
        End Property

        Public ReadOnly Property thoroughfare_name() As Integer
            Get
                Return _thoroughfare_name
            End Get
        End Property

        Public ReadOnly Property double_dependent_locality() As Integer
            Get
                Return _double_dependent_locality
            End Get
        End Property

        Public ReadOnly Property dependent_locality() As Integer
            Get
                Return _dependent_locality
            End Get
        End Property

        Public ReadOnly Property locality_name() As Integer
            Get
                Return _locality_name
            End Get
        End Property

        Public ReadOnly Property postcode_locator() As Integer
            Get
                Return _postcode_locator
            End Get
        End Property

        Public ReadOnly Property administrative_area() As Integer
            Get
                Return _administrative_area
            End Get
        End Property

        ''' <summary>
        ''' Among the listed formats this returns -1 only for plus.
        ''' </summary>
        Public ReadOnly Property building_number() As Integer
            Get
                Return _building_number
            End Get
        End Property

        ''' <summary>
        ''' latitude and longitude return -1 except in standard_v2 and plus_v2.
        ''' </summary>
        Public ReadOnly Property latitude() As Integer
            Get
                Return _latitude
            End Get
        End Property

        Public ReadOnly Property longitude() As Integer
            Get
                Return _longitude
            End Get
        End Property

        ''' <summary>
        ''' Returns the name computed from the format at construction, whatever branch ran.
        ''' </summary>
        Public ReadOnly Property formatName() As String
            Get
                Return _formatName
            End Get
        End Property

        ''' <summary>
        ''' The street end-point properties return -1 for every format except premium and
        ''' premium_v2.
        ''' </summary>
        Public ReadOnly Property street_start_x_coordinate() As Integer
            Get
                Return _street_start_x_coordinate
            End Get
        End Property

        Public ReadOnly Property street_start_y_coordinate() As Integer
            Get
                Return _street_start_y_coordinate
            End Get
        End Property

        Public ReadOnly Property street_end_x_coordinate() As Integer
            Get
                Return _street_end_x_coordinate
            End Get
        End Property

        Public ReadOnly Property street_end_y_coordinate() As Integer
            Get
                Return _street_end_y_coordinate
            End Get
        End Property

        ''' <summary>
        ''' The if_lpi properties return an empty string for any format other than premium and
        ''' premium_v2.
        ''' </summary>
        Public ReadOnly Property if_lpi_Organisation() As String
            Get
                Return _if_lpi_Organisation
            End Get
        End Property

        Public ReadOnly Property if_lpi_Sao_Start_Number() As String
            Get
                Return _if_lpi_Sao_Start_Number
            End Get
        End Property

        Public ReadOnly Property if_lpi_Sao_Start_Suffix() As String
            Get
                Return _if_lpi_Sao_Start_Suffix
            End Get
        End Property

        Public ReadOnly Property if_lpi_Sao_End_Number() As String
            Get
                Return _if_lpi_Sao_End_Number
            End Get
        End Property

        Public ReadOnly Property if_lpi_Sao_End_Suffix() As String
            Get
                Return _if_lpi_Sao_End_Suffix
            End Get
        End Property

        Public ReadOnly Property if_lpi_Sao_Text() As String
            Get
                Return _if_lpi_Sao_Text
            End Get
        End Property

        Public ReadOnly Property if_lpi_Pao_Start_Number() As String
            Get
                Return _if_lpi_Pao_Start_Number
            End Get
        End Property

        Public ReadOnly Property if_lpi_Pao_Start_Suffix() As String
            Get
                Return _if_lpi_Pao_Start_Suffix
            End Get
        End Property

        Public ReadOnly Property if_lpi_Pao_End_Number() As String
            Get
                Return _if_lpi_Pao_End_Number
            End Get
        End Property

        Public ReadOnly Property if_lpi_Pao_End_Suffix() As String
            Get
                Return _if_lpi_Pao_End_Suffix
            End Get
        End Property

        Public ReadOnly Property if_lpi_Pao_Text() As String
            Get
                Return _if_lpi_Pao_Text
            End Get
        End Property

        Public ReadOnly Property if_lpi_Street_Descriptor() As String
            Get
                Return _if_lpi_Street_Descriptor
            End Get
        End Property

        Public ReadOnly Property if_lpi_Street_Locality() As String
            Get
                Return _if_lpi_Street_Locality
            End Get
        End Property

        Public ReadOnly Property if_lpi_Street_Town() As String
            Get
                Return _if_lpi_Street_Town
            End Get
        End Property

        ''' <summary>
        ''' Returns blpu_postcode_locator for both premium formats.
        ''' </summary>
        Public ReadOnly Property if_lpi_Blpu_Postcode() As String
            Get
                Return _if_lpi_Blpu_Postcode
            End Get
        End Property
    End Class

End Class
