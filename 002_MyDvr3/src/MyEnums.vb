' The library's own enumerations, as MyDoc, MyPrint, cVt and MyDAF use them.
Namespace MyEnums

    ' d0 ... d8 are digit counts (formatTo hands them to Math.Round); the others name a company setting.
    Public Enum decimales
        Ninguno = -1
        Empresa = -2
        d0 = 0
        d1 = 1
        d2 = 2
        d3 = 3
        d4 = 4
        d5 = 5
        d6 = 6
        d7 = 7
        d8 = 8
        Bulto = 9
        Cantidad = 10
        Peso = 11
        Piezas = 12
        Precio = 13
        Tasa = 14
        Volumen = 15
    End Enum

    ' Handed to XColor.FromKnownColor: PDFsharp's XKnownColor values.
    Public Enum colorPDF
        Black = 7
        Transparent = 133
    End Enum

    ' Handed to New XFont: XFontStyle's values.
    Public Enum EstiloPDF
        Regular = 0
        Bold = 1
        Italic = 2
        BoldItalic = 3
        Underline = 4
        Strikeout = 8
    End Enum

    ' Assigned to XTextFormatter.Alignment: XParagraphAlignment's values.
    Public Enum alinParagrafo
        izq = 1
        centro = 2
        der = 3
    End Enum

    ' Assigned to PdfPage.Size: PageSize's value.
    Public Enum PaginaPDF
        A4 = 5
    End Enum

    Public Enum tFiltro
        sinFiltro
        enPrimera
        enTodas
    End Enum

    Public Enum Uni
        cm
        inch
        mm
        punto
    End Enum

    ' The other values are written as Excel colours; Ninguno is none.
    Public Enum tXLSColor
        Ninguno = -1
    End Enum

    Public Enum EstiloLineaExcel
        xlContinuous = 1
    End Enum

    Public Enum CanalDoc
        Normal
        Exportacion
    End Enum

    Public Enum FindContador
        codigo
        contador
        oidtipocon
        oidserie
        numinicio
        tipo
        oidimpuesto
        factrectificativa
        clavelibro
    End Enum

    Public Enum FindTipoContador
        codigo
        tipo_contador
        tabla
        columna_numero
        permite_intracom
        permite_contrap
        permite_secanal
        permite_canal
        permite_serie_doc
        tipo
        letra_doc
    End Enum

    Public Enum FindDoc
        OIDCuenta
        NumeroDoc
        FechaDoc
        TipoDoc
        DescripTransporte
        TotalDescuentosCab
        CobradoDoc
        EstadoDocumento
    End Enum

    ' The document types, by the letters of svdoc.tipo_doc.
    Public Enum TipoDoc
        A
        B
        C
        D
        E
        F
        I
        K
        M
        N
        R
        S
        Z
    End Enum

    ' Who a planning is for (aOpendPlanning): customers or prospects.
    Public Enum ETypeAccAge
        Cliente
        Prospecto
    End Enum

End Namespace
