' Lists the protection keys reported by the local license manager and, for each one, the licensed
' products found among its features, as labels in GroupBox1. Button1_Click asks Hasp.GetInfo for
' an XML reply shaped by a format template and turns it into hasp_info objects with XmlSerializer.
' It then logs into each key by its id to read a 48-byte block from that key's read-write file.
' Bytes from that block supply the numbers in each feature label, so the read has to finish before
' the feature loop for that key runs. The three classes at the end mirror the reply's XML so the
' serializer can fill them.
Imports Aladdin
Imports System.IO
Imports System.Xml.Serialization
Imports Aladdin.HASP
Public Class Form1

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim scope, format, license_string, xml As String
        Dim status As HaspStatus


        ' GetInfo scope: ask the license manager on localhost for every key it can see.
        scope = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
            "<haspscope>" & _
            "    <license_manager hostname=""localhost"" />" & _
            "</haspscope>"

        ' Login scope template: the "@" is replaced with one key's id so that each login targets
        ' only that key.
        Dim scope_hasp As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
           "<haspscope>" & _
           "    <hasp id=""@"" />" & _
           "</haspscope>"

        ' The root, element and attribute names here must match the XmlRoot, XmlElement and
        ' XmlAttribute names on the classes below for deserialization to fill id, type and
        ' feature.
        format = _
            "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
            "<haspformat root=""hasp_info"">" & _
            "    <hasp>" & _
            "        <attribute name=""id"" />" & _
            "        <attribute name=""type"" />" & _
            "        <feature>" & _
            "            <attribute name=""id"" />" & _
            "        </feature>" & _
            "    </hasp>" & _
            "</haspformat>"

        ' The same vendor code is passed to GetInfo and to every Login below.
        license_string = _
   "YOUR_HASP_VENDOR_CODE"

        ' GetInfo fills xml through its ByRef info parameter.
        xml = Nothing


        ' perform the query
        status = Hasp.GetInfo(scope, format, license_string, xml)

        ' Any status other than StatusOk shows one message box and adds no labels.
        If (Not HaspStatus.StatusOk = status) Then
            MessageBox.Show("ERROR")
        Else
            ' hasp_info is the root type, so the whole reply string is read into one object graph.
            Dim serializer As New XmlSerializer(GetType(hasp_info))
            Dim reader As New StringReader(xml)
            Dim info As hasp_info
            Dim data() As Byte
            info = CType(serializer.Deserialize(reader), hasp_info)

            'retrieve keys + features from xml doc
            Dim h = 0
            ' One pass per hasp element. h is declared outside this loop and keeps growing, so
            ' each key's header lands below the previous key's feature lines.
            For Each hasp_i As hasp_infoHasp In info.Items
                Dim login_status As HaspStatus
                Dim i As Integer
                Dim hasp_read As Hasp

                i = 0
                ' The buffer is reallocated for each key, so its labels use only bytes read from
                ' that key. ReDim data(47) gives indices 0 to 47; the highest index read below is
                ' 34.
                Dim size As Integer = 48 ' size info = 48
                ReDim data(size - 1)
                Dim feature As HaspFeature = HaspFeature.Default

                hasp_read = New Hasp(feature)
                ' Worked example: with id 12345, the scope passed to Login contains <hasp
                ' id="12345" />.
                login_status = hasp_read.Login(license_string, scope_hasp.Replace("@", hasp_i.id))


                Dim my_file As HaspFile
                my_file = hasp_read.GetFile(HaspFileId.ReadWrite)


                ' i stays 0, so the read starts at the file's first byte and fills data(0) through
                ' data(47).
                my_file.FilePos = i
                status = my_file.Read(data, 0, data.Length)
                ' Logging out here is fine because the labels below use only the local data copy.
                hasp_read.Logout()

                Dim lbl_hasp As New Label()
                ' Only the type string "HASP-HL" is labelled as a USB key; any other value,
                ' including Nothing, is labelled as a software key.
                If hasp_i.type = "HASP-HL" Then
                    lbl_hasp.Text = "KEY: " & hasp_i.id & "( USB KEY )"
                Else
                    lbl_hasp.Text = "KEY: " & hasp_i.id & "( SOFTWARE KEY )"
                End If

                lbl_hasp.Width = 700
                lbl_hasp.Height = 15
                ' Key headers sit at x 12 and feature lines at x 32. Each label is placed at y 37
                ' + h and then adds 20 to h, so the first key is at y 37 and its first feature is
                ' at y 57.
                lbl_hasp.Location = New Point(12, 37 + h)
                Me.GroupBox1.Controls.Add(lbl_hasp)
                h = h + 20

                ' Feature ids are compared as strings, as read from the XML attribute. Each
                ' matching id adds exactly one label; ids other than 6, 10, 17, 9, 1 and 3 add
                ' none.
                For Each f_i As hasp_infoHaspFeature In hasp_i.feature
                    If f_i.id = "6" Then 'VPAR
                        Dim lbl_vpar As New Label()

                        lbl_vpar.Width = 700
                        lbl_vpar.Height = 15
                        lbl_vpar.Location = New Point(32, 37 + h)

                        ' A zero in byte 4 is shown as 1 core. Byte 2 is shown as the plate limit
                        ' unchanged.
                        lbl_vpar.Text = "VPAR " & _
                                        " ( CORES: " & If(data(4) = 0, "1", data(4).ToString) & _
                                        "  , MAX PLATES: " & data(2).ToString & " )"

                        Me.GroupBox1.Controls.Add(lbl_vpar)
                        h = h + 20
                    End If

                    If f_i.id = "10" Then 'VPAR "VPAR SERVER",
                        Dim lbl_vpar As New Label()

                        lbl_vpar.Width = 700
                        lbl_vpar.Height = 15
                        lbl_vpar.Location = New Point(32, 37 + h)

                        ' Shows bytes 10, 11 and 14 as camera counts.
                        lbl_vpar.Text = "VPAR SERVER" & _
                                " ( LPR CAM: " & data(10).ToString & _
                                ", EV CAM: " & data(11).ToString & _
                                ", SPEED CAM : " & data(14).ToString & " )"


                        Me.GroupBox1.Controls.Add(lbl_vpar)
                        h = h + 20
                    End If

                    If f_i.id = "17" Then ' "NEURAL SERVER",
                        Dim lbl_vpar As New Label()

                        ' This label is made wider than the others because its text lists nine
                        ' values.
                        lbl_vpar.Width = 900
                        lbl_vpar.Height = 15
                        lbl_vpar.Location = New Point(32, 37 + h)

                        ' This label reuses bytes 10, 11 and 14 from the VPAR SERVER line and adds
                        ' bytes 34, 18, 20, 24, 28 and 30.
                        lbl_vpar.Text = "NEURAL SERVER" & _
                                " ( LPR CAM: " & data(10).ToString & _
                                ", CIDAR CAM : " & data(34).ToString & _
                                ", EV CAM: " & data(11).ToString & _
                                ", SPEED CAM : " & data(14).ToString & _
                                ", CLASS CAM : " & data(18).ToString & _
                                ", MAKE CAM : " & data(20).ToString & _
                                ", COLOR CAM : " & data(24).ToString & _
                                ", IO CAM : " & data(28).ToString & _
                                ", DORLET CAM : " & data(30).ToString & _
                                ")"


                        Me.GroupBox1.Controls.Add(lbl_vpar)
                        h = h + 20
                    End If

                    If f_i.id = "9" Then 'CIDAR
                        Dim lbl_cidar As New Label()
                        Dim containers As Integer

                        lbl_cidar.Width = 700
                        lbl_cidar.Height = 15
                        lbl_cidar.Location = New Point(32, 37 + h)

                        ' A zero in byte 3 becomes 1 container, the same rule the VPAR line
                        ' applies to cores. Byte 22 is shown unchanged.
                        containers = data(3)

                        If containers = 0 Then
                            containers = 1
                        End If

                        lbl_cidar.Text = "CIDAR" & _
                                        " ( CORES: " & data(22).ToString & _
                                        "  , MAX CONTAINERS: " & containers.ToString & " )"

                        Me.GroupBox1.Controls.Add(lbl_cidar)
                        h = h + 20
                    End If

                    If f_i.id = "1" Then 'IMODAR
                        Dim lbl_imodr As New Label()

                        lbl_imodr.Width = 700
                        lbl_imodr.Height = 15
                        lbl_imodr.Location = New Point(32, 37 + h)

                        ' Shows byte 23 as the core count.
                        lbl_imodr.Text = "IMODAR" & _
                                         " ( CORES: " & data(23).ToString & " )"

                        Me.GroupBox1.Controls.Add(lbl_imodr)
                        h = h + 20
                    End If

                    If f_i.id = "3" Then 'BBAR
                        Dim lbl_bbar As New Label()

                        lbl_bbar.Width = 700
                        lbl_bbar.Height = 15
                        lbl_bbar.Location = New Point(32, 37 + h)

                        ' This line shows only the product name and reads no bytes.
                        lbl_bbar.Text = "BBAR"

                        Me.GroupBox1.Controls.Add(lbl_bbar)
                        h = h + 20
                    End If
                Next

            Next


        End If
    End Sub
End Class

''' <summary>
''' Root of the deserialized reply. The XmlRoot attribute with an empty namespace matches the
''' unqualified hasp_info root named in the format template.
''' </summary>
<Serializable(), System.ComponentModel.DesignerCategory("code"), _
System.Diagnostics.DebuggerStepThrough(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
    Public Class hasp_info

    ''' <summary>
    ''' Holds one entry per hasp element in document order, or Nothing when the reply contains no
    ''' hasp element.
    ''' </summary>
    Private itemsField() As hasp_infoHasp

    <System.Xml.Serialization.XmlElementAttribute("hasp", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Items() As hasp_infoHasp()
        Get
            Return Me.itemsField
        End Get
        Set(value As hasp_infoHasp())
            Me.itemsField = value
        End Set
    End Property
End Class

''' <summary>
''' One hasp element of the reply: the key's id and type and its features.
''' </summary>
<Serializable(), System.ComponentModel.DesignerCategory("code"), _
System.Diagnostics.DebuggerStepThrough(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class hasp_infoHasp

    Private idField As String

    Private typeField As String

    ''' <summary>
    ''' Holds one entry per feature element under this key, or Nothing when the key lists no
    ''' features.
    ''' </summary>
    Private featureField() As hasp_infoHaspFeature

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property id() As String
        Get
            Return Me.idField
        End Get
        Set(value As String)
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(value As String)
            Me.typeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("feature", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property feature() As hasp_infoHaspFeature()
        Get
            Return Me.featureField
        End Get
        Set(value As hasp_infoHaspFeature())
            Me.featureField = value
        End Set
    End Property
End Class

''' <summary>
''' One feature element. Only its id attribute is kept, as a string, which is why Button1_Click
''' compares it against string literals.
''' </summary>
<Serializable(), System.ComponentModel.DesignerCategory("code"), _
System.Diagnostics.DebuggerStepThrough(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class hasp_infoHaspFeature

    Private idField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property id() As String
        Get
            Return Me.idField
        End Get
        Set(value As String)
            Me.idField = value
        End Set
    End Property
End Class
