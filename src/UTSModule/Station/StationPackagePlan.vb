' Holds a packing station plan's settings as properties and round-trips them through an XML file
' with a UtsStationPlan root and one Properties element. The constructor fills in defaults through
' CreateStationPlan. SaveFile writes every property, with enums by name. LoadFile checks the
' root's children and hands the Properties children to LoadProperties, which parses each one by
' element name and falls back to a default on bad text. Loading overwrites only the properties
' present in the file, so the defaults set at construction remain for the rest.
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace UTSModule.Station
    Public Class StationPackagePlan
        Inherits StationPlan

        ''' <summary>
        ''' The three CheckStatus settings start as Fail, and they also fall back to Fail when
        ''' loaded text does not parse.
        ''' </summary>
        Public Property CheckSnTested As CheckStatus
        Public Property CheckSnPackaged As CheckStatus
        Public Property CheckSnMO As CheckStatus
        ''' <summary>
        ''' CreateStationPlan leaves this unset, so a new plan holds 0, while an unparseable loaded
        ''' value becomes 1.
        ''' </summary>
        Public property PictureCount As integer
        Public property UnlockKey as string
        Public property BarCodeType As BarcodeTypes
        Public Property MissingQuantity As MissCountStatus
        Public Property MissingQuantityKey As String
        Public Property AutoPrint As Boolean
        Public Property ErrorSound As String
        Public Property TemplateFile As String
        Public Property BoxMumEditKey As String
        Public Property CompanyLogo As String
        Public Property CompanyName As String
        Public Property BoxNumText As String
        Public Property BoxBarCode As String
        Public Property ForwardPosition As String
        Public Property RearPosition As String
        Public Property Versions As String
        ''' <summary>
        ''' The base constructor records the packet and its station type before the defaults are
        ''' applied here.
        ''' </summary>
        Public Sub New(ByVal packet As StationPacket)
            MyBase.New(packet)
            CreateStationPlan()
        End Sub

        ''' <summary>
        ''' Resets every setting except PictureCount to its default. It is called from the
        ''' constructor and does not touch the base's packet or station type.
        ''' </summary>
        Public Overrides Sub CreateStationPlan()
            CheckSnTested = CheckStatus.Fail
            CheckSnPackaged = CheckStatus.Fail
            CheckSnMO = CheckStatus.Fail
            UnlockKey = ""
            BarCodeType = BarcodeTypes.AsTemplate
            MissingQuantity = MissCountStatus.Key
            MissingQuantityKey = ""
            AutoPrint = False
            ErrorSound = ""
            TemplateFile = ""
            BoxMumEditKey = ""
            CompanyLogo = ""
            CompanyName = ""
            BoxNumText = ""
            BoxBarCode = ""
            ForwardPosition = ""
            RearPosition = ""
            Versions = ""
        End Sub

        Public Overrides Sub SaveFile(ByVal path As String)
            ' UTF-8 without a byte order mark, indented one element per line.
            Dim xSetting = New XmlWriterSettings With {
                .Indent = True,
                .NewLineOnAttributes = False,
                .Encoding = New UTF8Encoding(False)
            }

            ' The Using block disposes the writer, which flushes the file; an existing file at
            ' path is overwritten.
            Using xmlWriter = Xml.XmlWriter.Create(path, xSetting)
                With xmlWriter
                    .WriteStartDocument()
                    .WriteStartElement("UtsStationPlan")

                    .WriteStartElement("Properties")
                    ' Enums are written by name, such as Fail, and AutoPrint as True or False;
                    ' these are the forms LoadProperties parses back.
                    .WriteElementString("CheckSnTested", CheckSnTested.ToString)
                    .WriteElementString("CheckSnPackaged", CheckSnPackaged.ToString)
                    .WriteElementString("CheckSnMO", CheckSnMO.ToString)
                    .WriteElementString("PictureCount", PictureCount.ToString)
                    .WriteElementString("UnlockKey", UnlockKey)
                    .WriteElementString("BarCodeType", BarCodeType.ToString)
                    .WriteElementString("MissingQuantity", MissingQuantity.ToString)
                    .WriteElementString("MissingQuantityKey", MissingQuantityKey)
                    .WriteElementString("AutoPrint", AutoPrint.ToString)
                    .WriteElementString("ErrorSound", ErrorSound)
                    .WriteElementString("TemplateFile", TemplateFile)
                    .WriteElementString("BoxMumEditKey", BoxMumEditKey)
                    .WriteElementString("CompanyLogo", CompanyLogo)
                    .WriteElementString("CompanyName", CompanyName)
                    .WriteElementString("BoxNumText", BoxNumText)
                    .WriteElementString("BoxBarCode", BoxBarCode)
                    .WriteElementString("ForwardPosition", ForwardPosition)
                    .WriteElementString("RearPosition", RearPosition)
                    .WriteElementString("Versions", Versions)
                    .WriteEndElement()

                    .WriteEndElement()
                    .WriteEndDocument()
                End With
            End Using
        End Sub

        ''' <summary>
        ''' Each child must be an element, since the cast throws for comments or text. Unknown names
        ''' are skipped, and a repeated name keeps its last value.
        ''' </summary>
        Private Sub LoadProperties(ByVal nodeList As XmlNodeList)
            For Each node As XmlNode In nodeList
                Dim element As XmlElement = CType(node, XmlElement)
                Select Case element.LocalName
                    Case "CheckSnTested"
                        ' Enum.TryParse accepts names case-sensitively and also accepts numeric
                        ' text, so 2 reads as Lock. On failure, such as with Passed, it yields
                        ' None, which the fallback then replaces with Fail.
                        If Not [Enum].TryParse(Of CheckStatus)(element.InnerText, CheckSnTested) Then
                            CheckSnTested = CheckStatus.Fail
                        End If
                    Case "CheckSnPackaged"
                        If Not [Enum].TryParse(Of CheckStatus)(element.InnerText, CheckSnPackaged) Then
                            CheckSnPackaged = CheckStatus.Fail
                        End If
                    Case "CheckSnMO"
                        If Not [Enum].TryParse(Of CheckStatus)(element.InnerText, CheckSnMO) Then
                            CheckSnMO = CheckStatus.Fail
                        End If
                    Case "PictureCount"
                        ' Text like 3 parses directly; empty or non-numeric text gives 1.
                        If Not [Integer].TryParse(element.InnerText, PictureCount) Then
                            PictureCount = 1
                        End If
                    Case "UnlockKey"
                        ' Text settings are taken as they are, so an empty element gives an empty
                        ' string.
                        UnlockKey = element.InnerText
                    Case "BarCodeType"
                        If Not [Enum].TryParse(Of BarcodeTypes)(element.InnerText, BarCodeType) Then
                            BarCodeType = BarcodeTypes.AsTemplate
                        End If
                    Case "MissingQuantity"
                        If Not [Enum].TryParse(Of MissCountStatus)(element.InnerText, MissingQuantity) Then
                            MissingQuantity = MissCountStatus.Key
                        End If
                    Case "MissingQuantityKey"
                        MissingQuantityKey = element.InnerText
                    Case "AutoPrint"
                        ' Boolean.TryParse takes True or False in any case, with surrounding
                        ' spaces allowed.
                        If Not [Boolean].TryParse(element.InnerText, AutoPrint) Then
                            AutoPrint = False
                        End If
                    Case "ErrorSound"
                        ErrorSound = element.InnerText
                    Case "TemplateFile"
                        TemplateFile = element.InnerText
                    Case "BoxMumEditKey"
                        BoxMumEditKey = element.InnerText
                    Case "CompanyLogo"
                        CompanyLogo = element.InnerText
                    Case "CompanyName"
                        CompanyName = element.InnerText
                    Case "BoxNumText"
                        BoxNumText = element.InnerText
                    Case "BoxBarCode"
                        BoxBarCode = element.InnerText
                    Case "RearPosition"
                        RearPosition = element.InnerText
                    Case "ForwardPosition"
                        ForwardPosition = element.InnerText
                    Case "Versions"
                        Versions = element.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Properties not in the file keep their current values, since nothing is reset before
        ''' parsing.
        ''' </summary>
        Public Overrides Sub LoadFile(ByVal path As String)
            Dim xmlDoc = New XmlDocument()
            xmlDoc.Load(path)

            ' The root must be named UtsStationPlan; otherwise SelectSingleNode returns Nothing
            ' and reading ChildNodes throws.
            Dim xmlNodes = xmlDoc.SelectSingleNode("UtsStationPlan").ChildNodes
            For Each node As XmlNode In xmlNodes
                Dim element As XmlElement = CType(node, XmlElement)
                Select Case element.LocalName
                    Case "Properties"
                        LoadProperties(element.ChildNodes)
                    Case Else
                        ' Any child other than Properties stops the load with an exception,
                        ' possibly after earlier Properties elements were already applied.
                        Throw New Exception(String.Format("StationPackagePlan LoadXml Unknown LocalName:{0}", element.LocalName))
                End Select

            Next
        End Sub

        ''' <summary>
        ''' Values are stored by name in the file, so renaming a member makes older files fall back
        ''' to Fail.
        ''' </summary>
        Public Enum CheckStatus
            None = 0
            Fail = 1
            Lock = 2
            Ignore = 3
        End Enum

        ''' <summary>
        ''' AsTemplate is the default and the load fallback.
        ''' </summary>
        Public Enum BarcodeTypes
            AsTemplate = 0
            CODE39 = 1
            CODE128A = 2
            CODE128B = 3
            CODE128C = 4
            EAN128 = 5
            EAN13 = 6
            Interleaved2of5 = 7
        End Enum

        ''' <summary>
        ''' Key is the default and the load fallback.
        ''' </summary>
        Public Enum MissCountStatus
            Yes = 0
            No = 1
            Key = 2
        End Enum

    End Class

End Namespace
