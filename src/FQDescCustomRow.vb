Option Compare Text

Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.ServFunctions

<
System.Runtime.InteropServices.ProgId("FQDescCustomRow_NET.FQDescCustomRow"),
System.Runtime.InteropServices.ComDefaultInterface(GetType(ISAFObject)),
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),
System.Runtime.InteropServices.ComVisible(True)
>
Public Class FQDescCustomRow : Implements ISAFObject

    ' ========================================================================================
    ' MANEJO DE LA CONEXION
    Private mSAFConnect As ISAFConnect
    Private mData As ISAFObject
    Private mParent As ISAFObject

    ' ========================================================================================
    ' MANEJO DE ERRORES
    Private mErrorDescription As String = ""

    ' ========================================================================================
    ' METODOS ENCAPSULADOS DE ISAFData
    Private Function SAFObject_Execute(ByVal Name As String, Optional ByRef Params As SAFParamsTypeLib.ISAFParams = Nothing, Optional ByVal pID As Integer = 0) As Object Implements ISAFObject.Execute
        If Params Is Nothing Then
            Params = mSAFConnect.Parent.newISAFParams()
            If (pID <> 0) Then
                Params.ParamsValue("ID", "1") = pID
            End If
        End If
        Return mData.Execute(Name, Params)
    End Function

    Private Sub InitFields()
        Dim mF As ISAFFields = mData.Fields
        Dim mField As ISAFField
        mF.Clear()

        mField = mF.newField()
        With mField
            .Name = "ID"
            .FType = SAFDataType.saDTAutoInc
            .Attributes(ISAFFieldAttributeEnum.saFldCalculated) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoModif) = True
            .IndexType = IndexTypeEnum.saIndexPrimary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "SYS_FLAGS"
            .FType = SAFDataType.saDTInteger
            .Attributes(ISAFFieldAttributeEnum.saFldNoModif) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "SAFINDEX"
            .FType = SAFDataType.saDTString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.saFldLocked) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "INACTIVE"
            .FType = SAFDataType.saDTBoolean
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "HYPERCUBENAME"
            .FType = SAFDataType.saDTString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.saFldLocked) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL9VALUE"
            .FType = SAFDataType.saDTFloat
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL9TEXT"
            .FType = SAFDataType.saDTString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.saFldLocked) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL8VALUE"
            .FType = SAFDataType.saDTFloat
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL8TEXT"
            .FType = SAFDataType.saDTString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.saFldLocked) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL7VALUE"
            .FType = SAFDataType.saDTFloat
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL7TEXT"
            .FType = SAFDataType.saDTString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.saFldLocked) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL6VALUE"
            .FType = SAFDataType.saDTFloat
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL6TEXT"
            .FType = SAFDataType.saDTString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.saFldLocked) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL5VALUE"
            .FType = SAFDataType.saDTFloat
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL5TEXT"
            .FType = SAFDataType.saDTString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.saFldLocked) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL4VALUE"
            .FType = SAFDataType.saDTFloat
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL4TEXT"
            .FType = SAFDataType.saDTString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.saFldLocked) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL3VALUE"
            .FType = SAFDataType.saDTFloat
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL3TEXT"
            .FType = SAFDataType.saDTString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.saFldLocked) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL2VALUE"
            .FType = SAFDataType.saDTFloat
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL2TEXT"
            .FType = SAFDataType.saDTString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.saFldLocked) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL1VALUE"
            .FType = SAFDataType.saDTFloat
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL1TEXT"
            .FType = SAFDataType.saDTString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.saFldLocked) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL11VALUE"
            .FType = SAFDataType.saDTFloat
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL11TEXT"
            .FType = SAFDataType.saDTString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.saFldLocked) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL10VALUE"
            .FType = SAFDataType.saDTFloat
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL10TEXT"
            .FType = SAFDataType.saDTString
            .Size = 127
            .Attributes(ISAFFieldAttributeEnum.saFldLocked) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDFQDESCROW"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDCOL1FORMULA"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDCOL2FORMULA"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDCOL3FORMULA"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDCOL4FORMULA"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDCOL5FORMULA"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDCOL6FORMULA"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDCOL7FORMULA"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDCOL8FORMULA"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDCOL9FORMULA"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDCOL10FORMULA"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDCOL11FORMULA"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDFRTAXONOMYTYPE1"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDFRTAXONOMYTYPE2"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDFRTAXONOMYTYPE3"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDFRTAXONOMYTYPE4"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDFRTAXONOMYTYPE5"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDFRTAXONOMYTYPE6"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDFRTAXONOMYTYPE7"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDFRTAXONOMYTYPE8"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDFRTAXONOMYTYPE9"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDFRTAXONOMYTYPE10"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDFRTAXONOMYTYPE11"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "IDFRTAXONOMYPERIOD"
            .FType = SAFDataType.saDTObjectID
            .Attributes(ISAFFieldAttributeEnum.saFldNoClone) = True
            .Attributes(ISAFFieldAttributeEnum.saFldNoInsert) = True
            .IndexType = IndexTypeEnum.saIndexSecondary
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "FQDESCROW"
            .FType = SAFDataType.saDTObject
            .LinkObject = "FQDESCROW"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFQDESCROW"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL1FORMULA"
            .FType = SAFDataType.saDTObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL1FORMULA"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL2FORMULA"
            .FType = SAFDataType.saDTObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL2FORMULA"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL3FORMULA"
            .FType = SAFDataType.saDTObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL3FORMULA"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL4FORMULA"
            .FType = SAFDataType.saDTObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL4FORMULA"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL5FORMULA"
            .FType = SAFDataType.saDTObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL5FORMULA"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL6FORMULA"
            .FType = SAFDataType.saDTObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL6FORMULA"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL7FORMULA"
            .FType = SAFDataType.saDTObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL7FORMULA"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL8FORMULA"
            .FType = SAFDataType.saDTObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL8FORMULA"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL9FORMULA"
            .FType = SAFDataType.saDTObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL9FORMULA"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL10FORMULA"
            .FType = SAFDataType.saDTObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL10FORMULA"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "COL11FORMULA"
            .FType = SAFDataType.saDTObject
            .LinkObject = "BQSTATEMENTROW"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDCOL11FORMULA"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "FRTAXONOMYTYPE1"
            .FType = SAFDataType.saDTObject
            .LinkObject = "FRTAXONOMYTYPE"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMYTYPE1"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "FRTAXONOMYTYPE2"
            .FType = SAFDataType.saDTObject
            .LinkObject = "FRTAXONOMYTYPE"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMYTYPE2"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "FRTAXONOMYTYPE3"
            .FType = SAFDataType.saDTObject
            .LinkObject = "FRTAXONOMYTYPE"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMYTYPE3"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "FRTAXONOMYTYPE4"
            .FType = SAFDataType.saDTObject
            .LinkObject = "FRTAXONOMYTYPE"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMYTYPE4"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "FRTAXONOMYTYPE5"
            .FType = SAFDataType.saDTObject
            .LinkObject = "FRTAXONOMYTYPE"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMYTYPE5"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "FRTAXONOMYTYPE6"
            .FType = SAFDataType.saDTObject
            .LinkObject = "FRTAXONOMYTYPE"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMYTYPE6"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "FRTAXONOMYTYPE7"
            .FType = SAFDataType.saDTObject
            .LinkObject = "FRTAXONOMYTYPE"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMYTYPE7"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "FRTAXONOMYTYPE8"
            .FType = SAFDataType.saDTObject
            .LinkObject = "FRTAXONOMYTYPE"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMYTYPE8"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "FRTAXONOMYTYPE9"
            .FType = SAFDataType.saDTObject
            .LinkObject = "FRTAXONOMYTYPE"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMYTYPE9"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "FRTAXONOMYTYPE10"
            .FType = SAFDataType.saDTObject
            .LinkObject = "FRTAXONOMYTYPE"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMYTYPE10"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "FRTAXONOMYTYPE11"
            .FType = SAFDataType.saDTObject
            .LinkObject = "FRTAXONOMYTYPE"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMYTYPE11"
            End With
        End With
        mF.Add(mField)

        mField = mF.newField()
        With mField
            .Name = "FRTAXONOMYPERIOD"
            .FType = SAFDataType.saDTObject
            .LinkObject = "FRTAXONOMYPERIOD"
            .LinkAttributes = SAFTypeLibNET.LinkAttributeEnum.saLinkOneToOne
            .LinkQuery = "ID=<?>"
            With .LinkProperty
                .Name = "ID"
                .Value = "IDFRTAXONOMYPERIOD"
            End With
        End With
        mF.Add(mField)

        mData.Query = "SELECT * FROM FQDESCCUSTOMROW"
    End Sub

    Private ReadOnly Property SAFObject_SAFType() As String Implements ISAFObject.SAFType
        Get
            SAFObject_SAFType = "FQDescCustomRow"
        End Get
    End Property

    Private Function SAFObject_Init() As Boolean Implements ISAFObject.Init
        Return mData.Init
    End Function

    Private Function SAFObject_AddNew() As Boolean Implements ISAFObject.AddNew
        Return mData.AddNew
    End Function

    Private Function SAFObject_Update() As Boolean Implements ISAFObject.Update
        Return mData.Update
    End Function

    Private Function SAFObject_CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        Return mData.CancelUpdate
    End Function

    Private Function SAFObject_Delete() As Boolean Implements ISAFObject.Delete
        Return mData.Delete
    End Function

    Private Function SAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        Return mData.Move(off, start)
    End Function

    Private Function SAFObject_FirstRec() As Boolean Implements ISAFObject.FirstRec
        Return mData.FirstRec()
    End Function


    Private Function SAFObject_LastRec() As Boolean Implements ISAFObject.LastRec
        Return mData.LastRec()
    End Function


    Private Function SAFObject_PrevRec() As Boolean Implements ISAFObject.PrevRec
        Return mData.PrevRec()
    End Function


    Private Function SAFObject_NextRec() As Boolean Implements ISAFObject.NextRec
        Return mData.NextRec()
    End Function

    Private ReadOnly Property SAFObject_Count() As Integer Implements ISAFObject.Count
        Get
            Return mData.Count
        End Get
    End Property

    Private Function SAFObject_Requery(Optional ByVal memberQuery As Boolean = True, Optional ByVal deep As Boolean = False, Optional ByVal localQuery As Boolean = False) As Boolean Implements ISAFObject.Requery
        Return mData.Requery(memberQuery, deep, localQuery)
    End Function

    Private Function SAFObject_Find(ByVal vFind As String, Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.saFindFirst) As Boolean Implements ISAFObject.Find
        Return mData.Find(vFind, direction)
    End Function

    Private Function SAFObject_ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        Return mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property SAFObject_LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
        Get
            Return mData.LinkProperty
        End Get
    End Property

    Private Function SAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        Return mData.GetRows(rows, start, fields, includeBookmarks)
    End Function


    Private ReadOnly Property SAFObject_Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            Return mData.Fields
        End Get
    End Property
    Private Property SAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            Return mData.Field(pIndex)
        End Get
        Set(ByVal Value As Object)
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Field(pIndex) = Value
            Else
                If InStr(1, pIndex, ".") > 0 Then
                    mData.Attributes(ISAFObjectAttributeEnum.saObjNoValidate) = True
                    Dim mDot As Integer
                    mDot = InStr(1, pIndex, ".")
                    Dim mObject As SAFTypeLibNET.ISAFObject
                    mObject = mData.Field(Left(pIndex, mDot - 1))
                    mObject.Field(Mid(pIndex, mDot + 1)) = Value
                Else
                    mData.Field(pIndex) = Value
                End If
            End If
        End Set
    End Property

    Private Property SAFObject_Order() As String Implements ISAFObject.Order
        Get
            Return mData.Order
        End Get
        Set(ByVal Value As String)
            mData.Order = Value
        End Set
    End Property

    Private Property SAFObject_Filter() As String Implements ISAFObject.Filter
        Get
            Return mData.Filter
        End Get
        Set(ByVal Value As String)
            mData.Filter = Value
        End Set
    End Property

    Private Property SAFObject_Query() As String Implements ISAFObject.Query
        Get
            Return mData.Query
        End Get
        Set(ByVal Value As String)
            mData.Query = Value
        End Set
    End Property

    Private ReadOnly Property SAFObject_BOF() As Boolean Implements ISAFObject.BOF
        Get
            Return mData.BOF
        End Get
    End Property

    Private ReadOnly Property SAFObject_EOF() As Boolean Implements ISAFObject.EOF
        Get
            Return mData.EOF
        End Get
    End Property


    Private ReadOnly Property SAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            Dim pRes As Boolean
            pRes = mData.IsValid
            If pRes = False Then
                mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.saObjErrorDescription)
                Return False
            End If
            If mData.EOF Then Return True
            Return pRes
        End Get
    End Property

    Private Property SAFObject_Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            Return mData.Bookmark
        End Get
        Set(ByVal Value As Object)
            mData.Bookmark = Value
        End Set
    End Property

    Private Property SAFObject_Attributes(ByVal index As SAFTypeLibNET.ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            Select Case index
                Case ISAFObjectAttributeEnum.saObjClusterData
                    Dim pParams As SAFParamsTypeLib.ISAFParams
                    pParams = mSAFConnect.Parent.newISAFParams()
                    pParams.ParamsValue("Clustered") = "ID"
                    pParams.ParamsValue("Primary") = "ID"

                    pParams.ParamsValue("I_FQDescCustomRow_IDFQDESCROW", "Field_1") = "IDFQDESCROW"
                    pParams.ParamsValue("I_FQDescCustomRow_IDCOL1FORMULA", "Field_1") = "IDCOL1FORMULA"
                    pParams.ParamsValue("I_FQDescCustomRow_IDCOL2FORMULA", "Field_1") = "IDCOL2FORMULA"
                    pParams.ParamsValue("I_FQDescCustomRow_IDCOL3FORMULA", "Field_1") = "IDCOL3FORMULA"
                    pParams.ParamsValue("I_FQDescCustomRow_IDCOL4FORMULA", "Field_1") = "IDCOL4FORMULA"
                    pParams.ParamsValue("I_FQDescCustomRow_IDCOL5FORMULA", "Field_1") = "IDCOL5FORMULA"
                    pParams.ParamsValue("I_FQDescCustomRow_IDCOL6FORMULA", "Field_1") = "IDCOL6FORMULA"
                    pParams.ParamsValue("I_FQDescCustomRow_IDCOL7FORMULA", "Field_1") = "IDCOL7FORMULA"
                    pParams.ParamsValue("I_FQDescCustomRow_IDCOL8FORMULA", "Field_1") = "IDCOL8FORMULA"
                    pParams.ParamsValue("I_FQDescCustomRow_IDCOL9FORMULA", "Field_1") = "IDCOL9FORMULA"
                    pParams.ParamsValue("I_FQDescCustomRow_IDCOL10FORMULA", "Field_1") = "IDCOL10FORMULA"
                    pParams.ParamsValue("I_FQDescCustomRow_IDCOL11FORMULA", "Field_1") = "IDCOL11FORMULA"
                    pParams.ParamsValue("I_FQDescCustomRow_IDFRTAXONOMYTYPE1", "Field_1") = "IDFRTAXONOMYTYPE1"
                    pParams.ParamsValue("I_FQDescCustomRow_IDFRTAXONOMYTYPE2", "Field_1") = "IDFRTAXONOMYTYPE2"
                    pParams.ParamsValue("I_FQDescCustomRow_IDFRTAXONOMYTYPE3", "Field_1") = "IDFRTAXONOMYTYPE3"
                    pParams.ParamsValue("I_FQDescCustomRow_IDFRTAXONOMYTYPE4", "Field_1") = "IDFRTAXONOMYTYPE4"
                    pParams.ParamsValue("I_FQDescCustomRow_IDFRTAXONOMYTYPE5", "Field_1") = "IDFRTAXONOMYTYPE5"
                    pParams.ParamsValue("I_FQDescCustomRow_IDFRTAXONOMYTYPE6", "Field_1") = "IDFRTAXONOMYTYPE6"
                    pParams.ParamsValue("I_FQDescCustomRow_IDFRTAXONOMYTYPE7", "Field_1") = "IDFRTAXONOMYTYPE7"
                    pParams.ParamsValue("I_FQDescCustomRow_IDFRTAXONOMYTYPE8", "Field_1") = "IDFRTAXONOMYTYPE8"
                    pParams.ParamsValue("I_FQDescCustomRow_IDFRTAXONOMYTYPE9", "Field_1") = "IDFRTAXONOMYTYPE9"
                    pParams.ParamsValue("I_FQDescCustomRow_IDFRTAXONOMYTYPE10", "Field_1") = "IDFRTAXONOMYTYPE10"
                    pParams.ParamsValue("I_FQDescCustomRow_IDFRTAXONOMYTYPE11", "Field_1") = "IDFRTAXONOMYTYPE11"
                    pParams.ParamsValue("I_FQDescCustomRow_IDFRTAXONOMYPERIOD", "Field_1") = "IDFRTAXONOMYPERIOD"

                    Return pParams
                Case ISAFObjectAttributeEnum.saObjLinkContainer
                    Dim pSubCadena(0, 2)
                    pSubCadena(0, 0) = "FPReportCustomRow"
                    pSubCadena(0, 1) = "IDFQDESCCUSTOMROW"
                    pSubCadena(0, 2) = False
                    Return pSubCadena
                Case ISAFObjectAttributeEnum.saObjErrorDescription ' Obtener atrib. indice 37
                    Return mErrorDescription
                Case ISAFObjectAttributeEnum.saObjReadOnly ' Obtener atrib. indice 3
                    Return False
                Case ISAFObjectAttributeEnum.saObjNoInsert ' Obtener atrib. indice 6
                    Return False
                Case Else
                    Return mData.Attributes(index)
            End Select
        End Get
        Set(ByVal Value As Object)
            If IsReference(Value) AndAlso Not TypeOf Value Is String Then
                mData.Attributes(index) = Value
            Else
                mData.Attributes(index) = Value
            End If
        End Set
    End Property

    ' ========================================================================================
    ' METODOS GENERALES
    Private Property SAFObject_Tag() As Object Implements ISAFObject.Tag
        Get
            Return mData.Tag
        End Get
        Set(ByVal Value As Object)
            mData.Tag = Value
        End Set
    End Property

    Private Property SAFObject_SAFConnect() As SAFTypeLibNET.ISAFConnect Implements SAFTypeLibNET.ISAFObject.SAFConnect
        Get
            Return mSAFConnect
        End Get
        Set(ByVal Value As SAFTypeLibNET.ISAFConnect)
            mSAFConnect = Value
            If mData Is Nothing Then
                mData = mSAFConnect.GetISAFObjectImpl()
                mData.Parent = Me
                mData.SAFConnect = mSAFConnect
                InitFields()
            End If
        End Set
    End Property

    Private Property SAFObject_Parent() As SAFTypeLibNET.ISAFObject Implements SAFTypeLibNET.ISAFObject.Parent
        Get
            Return mParent
        End Get
        Set(ByVal Value As SAFTypeLibNET.ISAFObject)
            mParent = Value
        End Set
    End Property

End Class
