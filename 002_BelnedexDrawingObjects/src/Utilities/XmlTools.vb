' Static helpers that convert typed values to and from XML attributes and element text, and that
' create, load and save XML documents. Values can be written three ways: as attributes or child
' elements added to an XmlDocument tree, or as attributes or elements streamed to a forward-only
' XmlWriter. Every value-taking writer skips its type's default (empty string, zero, False,
' Date.MinValue, an empty color) unless alwaysAppend is True. The typed readers return those same
' defaults when the attribute or child element is missing, so an omitted value reads back as that
' default. Numbers and Booleans are stored as ToString text, dates in a fixed pattern and colors
' as the signed ARGB integer, and reading them back goes through ConvertValue. Load and save
' failures are shown to the user in a message box and reach the caller only as Nothing or False.
Imports System.IO
Imports System.Xml

Namespace Utilities

    ''' <summary>
    ''' XMLに関する汎用処理クラス
    ''' </summary>
    Friend Class XmlTools

        '========================================================================================
        '==　XML属性　作成
        '========================================================================================

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String) As XmlAttribute

            ' The attribute is created by the element's OwnerDocument because an XmlAttribute can
            ' only join the document that created it. This also works for an element not yet
            ' attached to the tree.
            Dim attribute As XmlAttribute
            attribute = element.OwnerDocument.CreateAttribute(name)
            ' Attributes.Append replaces an existing attribute with the same name instead of
            ' adding a duplicate, so two calls with one name leave a single attribute.
            element.Attributes.Append(attribute)
            ' The attribute is returned with no value so that the typed overloads below can fill
            ' in Value themselves.
            AppendAttribute = attribute

        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As String) As XmlAttribute
            ' With the default flag of False, an empty or Nothing string produces no attribute and
            ' the call returns Nothing.
            Return AppendAttribute(element, name, value, False)
        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As String, ByVal alwaysAppend As Boolean) As XmlAttribute

            ' Stays Nothing when the value is skipped, so callers must check the result before
            ' using it.
            Dim attribute As XmlAttribute = Nothing
            ' Both Nothing and a zero-length string count as empty. With alwaysAppend True the
            ' attribute is created anyway, giving for example name="" for an empty string.
            If (value Is Nothing = False AndAlso value.Length <> 0) OrElse alwaysAppend Then
                attribute = AppendAttribute(element, name)
                attribute.Value = value
            End If

            ' 戻り値
            AppendAttribute = attribute

        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Byte) As XmlAttribute
            ' A Byte of 0 is omitted by default. Reading the absent attribute through
            ' GetAttributeValueByte gives 0 again, so the round trip keeps the value.
            Return AppendAttribute(element, name, value, False)
        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Byte, ByVal alwaysAppend As Boolean) As XmlAttribute

            Dim attribute As XmlAttribute = Nothing
            ' Exact zero is the skipped default for every numeric overload here. With alwaysAppend
            ' True, a 0 is written as the text "0".
            If value <> 0 OrElse alwaysAppend Then
                attribute = AppendAttribute(element, name)
                ' Integral ToString gives plain decimal digits, so 200 is stored as "200".
                attribute.Value = value.ToString()
            End If

            ' 戻り値
            AppendAttribute = attribute

        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Short) As XmlAttribute
            ' Delegates with alwaysAppend False, following the same pattern as the other types.
            Return AppendAttribute(element, name, value, False)
        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Short, ByVal alwaysAppend As Boolean) As XmlAttribute

            Dim attribute As XmlAttribute = Nothing
            ' Only exact zero is skipped, so a negative value such as -5 is written as "-5".
            If value <> 0 OrElse alwaysAppend Then
                attribute = AppendAttribute(element, name)
                attribute.Value = value.ToString()
            End If

            ' 戻り値
            AppendAttribute = attribute

        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Integer) As XmlAttribute
            ' Same zero-skipping default as the Byte and Short wrappers.
            Return AppendAttribute(element, name, value, False)
        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Integer, ByVal alwaysAppend As Boolean) As XmlAttribute

            Dim attribute As XmlAttribute = Nothing
            ' Any nonzero Integer passes this test, including Integer.MinValue, and is stored as
            ' its signed decimal digits.
            If value <> 0 OrElse alwaysAppend Then
                attribute = AppendAttribute(element, name)
                attribute.Value = value.ToString()
            End If

            ' 戻り値
            AppendAttribute = attribute

        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Single) As XmlAttribute
            ' The Single default is 0, the same value GetAttributeValueSingle returns for a
            ' missing attribute.
            Return AppendAttribute(element, name, value, False)
        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Single, ByVal alwaysAppend As Boolean) As XmlAttribute

            Dim attribute As XmlAttribute = Nothing
            ' A Single of negative zero compares equal to 0 and is skipped. NaN is unequal to 0,
            ' so it is written.
            If value <> 0 OrElse alwaysAppend Then
                attribute = AppendAttribute(element, name)
                ' ToString without arguments uses the current culture, so the decimal separator in
                ' the stored text follows the machine's settings; 1.5 may become "1.5" or "1,5".
                attribute.Value = value.ToString()
            End If

            ' 戻り値
            AppendAttribute = attribute

        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Double) As XmlAttribute
            ' The Double wrapper keeps the same default as the Single one.
            Return AppendAttribute(element, name, value, False)
        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Double, ByVal alwaysAppend As Boolean) As XmlAttribute

            Dim attribute As XmlAttribute = Nothing
            ' Uses the same comparison as the Single overload: negative zero is skipped and NaN or
            ' infinities are written.
            If value <> 0 OrElse alwaysAppend Then
                attribute = AppendAttribute(element, name)
                attribute.Value = value.ToString()
            End If

            ' 戻り値
            AppendAttribute = attribute

        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Decimal) As XmlAttribute
            ' Decimal zero is skipped by default, like the other numeric types.
            Return AppendAttribute(element, name, value, False)
        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Decimal, ByVal alwaysAppend As Boolean) As XmlAttribute

            Dim attribute As XmlAttribute = Nothing
            ' Decimal equality ignores scale, so 0.00 counts as zero and is skipped. A value such
            ' as 0.50 is written with its trailing zero as "0.50".
            If value <> 0 OrElse alwaysAppend Then
                attribute = AppendAttribute(element, name)
                attribute.Value = value.ToString()
            End If

            ' 戻り値
            AppendAttribute = attribute

        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Boolean) As XmlAttribute
            ' False is the skipped default, so by default a Boolean attribute appears only when
            ' the value is True.
            Return AppendAttribute(element, name, value, False)
        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Boolean, ByVal alwaysAppend As Boolean) As XmlAttribute

            Dim attribute As XmlAttribute = Nothing
            ' True is always written. False is written only when alwaysAppend forces it.
            If value OrElse alwaysAppend Then
                attribute = AppendAttribute(element, name)
                ' Boolean.ToString gives "True" or "False".
                attribute.Value = value.ToString()
            End If

            ' 戻り値
            AppendAttribute = attribute

        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As DateTime) As XmlAttribute
            ' Date.MinValue acts as "no date" for all Date overloads in this class.
            Return AppendAttribute(element, name, value, False)
        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As DateTime, ByVal alwaysAppend As Boolean) As XmlAttribute

            Dim attribute As XmlAttribute = Nothing
            ' Any value other than Date.MinValue is written, including midnight of a real day.
            If value <> DateTime.MinValue OrElse alwaysAppend Then
                attribute = AppendAttribute(element, name)
                ' The custom pattern keeps a four-digit year, a 24-hour clock and whole seconds,
                ' so fractional seconds are dropped. The "/" in the pattern is the culture's date
                ' separator, not a literal slash.
                attribute.Value = value.ToString("yyyy/MM/dd HH:mm:ss")
            End If

            ' 戻り値
            AppendAttribute = attribute

        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Color) As XmlAttribute
            ' An empty color is the skipped default.
            Return AppendAttribute(element, name, value, False)
        End Function

        ''' <summary>XML属性を作成します。</summary>
        Public Shared Function AppendAttribute(ByVal element As XmlElement, ByVal name As String, ByVal value As Color, ByVal alwaysAppend As Boolean) As XmlAttribute

            Dim attribute As XmlAttribute = Nothing
            ' SdoTools.IsColorEmpty decides emptiness here and in the element and XmlWriter
            ' overloads, so all three paths omit the same colors.
            If (SdoTools.IsColorEmpty(value) = False) OrElse alwaysAppend Then
                attribute = AppendAttribute(element, name)
                ' An empty color forced out by alwaysAppend is written as an empty string, not as
                ' a number.
                If (SdoTools.IsColorEmpty(value)) Then
                    attribute.Value = ""
                Else
                    ' ToArgb packs alpha, red, green and blue into one signed Integer, so opaque
                    ' colors come out negative. Opaque red, for example, is stored as "-65536".
                    attribute.Value = value.ToArgb().ToString()
                End If
            End If

            ' 戻り値
            AppendAttribute = attribute

        End Function

        '========================================================================================
        '==　XML要素　作成
        '========================================================================================

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String) As XmlElement
            ' The element is created by the parent's owner document so that it can be appended,
            ' and it is added after the parent's existing children.
            Dim element As XmlElement = parent.OwnerDocument.CreateElement(name)
            parent.AppendChild(element)
            ' The new element is returned so that callers can add attributes or children to it.
            Return element
        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As String) As XmlElement
            ' With the default flag, an empty or Nothing string yields no element and Nothing is
            ' returned.
            Return AppendElement(parent, name, value, False)
        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As String, ByVal alwaysAppend As Boolean) As XmlElement

            Dim element As XmlElement = Nothing
            ' A skipped value returns Nothing. With alwaysAppend True and an empty string, an
            ' element with empty text is created.
            If (value Is Nothing = False AndAlso value.Length <> 0) OrElse alwaysAppend Then
                element = AppendElement(parent, name)
                ' InnerText replaces any children with a single text node, so characters such as <
                ' in the value are escaped when saved rather than parsed as markup.
                element.InnerText = value
            End If

            ' 戻り値
            AppendElement = element

        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Byte) As XmlElement
            ' A Byte of 0 produces no element unless forced.
            Return AppendElement(parent, name, value, False)
        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Byte, ByVal alwaysAppend As Boolean) As XmlElement

            Dim element As XmlElement = Nothing
            ' Follows the same zero rule as AppendAttribute, so the attribute and element forms of
            ' a value are omitted in the same cases.
            If value <> 0 OrElse alwaysAppend Then
                element = AppendElement(parent, name)
                element.InnerText = value.ToString()
            End If

            ' 戻り値
            AppendElement = element

        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Short) As XmlElement
            ' Short wrapper, zero omitted by default.
            Return AppendElement(parent, name, value, False)
        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Short, ByVal alwaysAppend As Boolean) As XmlElement

            Dim element As XmlElement = Nothing
            ' Negative Short values are nonzero and always produce an element.
            If value <> 0 OrElse alwaysAppend Then
                element = AppendElement(parent, name)
                element.InnerText = value.ToString()
            End If

            ' 戻り値
            AppendElement = element

        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Integer) As XmlElement
            ' Integer wrapper, zero omitted by default.
            Return AppendElement(parent, name, value, False)
        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Integer, ByVal alwaysAppend As Boolean) As XmlElement

            Dim element As XmlElement = Nothing
            ' Nonzero Integers are stored as decimal digits in the element text.
            If value <> 0 OrElse alwaysAppend Then
                element = AppendElement(parent, name)
                element.InnerText = value.ToString()
            End If

            ' 戻り値
            AppendElement = element

        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Single) As XmlElement
            ' Single wrapper, zero omitted by default.
            Return AppendElement(parent, name, value, False)
        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Single, ByVal alwaysAppend As Boolean) As XmlElement

            Dim element As XmlElement = Nothing
            ' Element text uses culture-dependent ToString, as the attribute form does.
            If value <> 0 OrElse alwaysAppend Then
                element = AppendElement(parent, name)
                element.InnerText = value.ToString()
            End If

            ' 戻り値
            AppendElement = element

        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Double) As XmlElement
            ' Double wrapper, zero omitted by default.
            Return AppendElement(parent, name, value, False)
        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Double, ByVal alwaysAppend As Boolean) As XmlElement

            Dim element As XmlElement = Nothing
            ' Negative zero is skipped and NaN is written, as in the Double attribute overload.
            If value <> 0 OrElse alwaysAppend Then
                element = AppendElement(parent, name)
                element.InnerText = value.ToString()
            End If

            ' 戻り値
            AppendElement = element

        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Decimal) As XmlElement
            ' Decimal wrapper, zero omitted by default.
            Return AppendElement(parent, name, value, False)
        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Decimal, ByVal alwaysAppend As Boolean) As XmlElement

            Dim element As XmlElement = Nothing
            ' 0.00 counts as zero here too, because Decimal equality ignores scale.
            If value <> 0 OrElse alwaysAppend Then
                element = AppendElement(parent, name)
                element.InnerText = value.ToString()
            End If

            ' 戻り値
            AppendElement = element

        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Boolean) As XmlElement
            ' Boolean wrapper, so by default only True creates an element.
            Return AppendElement(parent, name, value, False)
        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Boolean, ByVal alwaysAppend As Boolean) As XmlElement

            Dim element As XmlElement = Nothing
            ' Element text is "True" or "False", the same as the attribute form.
            If value OrElse alwaysAppend Then
                element = AppendElement(parent, name)
                element.InnerText = value.ToString()
            End If

            ' 戻り値
            AppendElement = element

        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Date) As XmlElement
            ' Date wrapper, with Date.MinValue skipped.
            Return AppendElement(parent, name, value, False)
        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Date, ByVal alwaysAppend As Boolean) As XmlElement

            Dim element As XmlElement = Nothing
            ' Date is the Visual Basic name for DateTime, so this matches the attribute overload's
            ' MinValue test and pattern.
            If value <> Date.MinValue OrElse alwaysAppend Then
                element = AppendElement(parent, name)
                ' Uses the same pattern as AppendAttribute, so both forms are handed the same kind
                ' of text when read back through ConvertValue.ToDate.
                element.InnerText = value.ToString("yyyy/MM/dd HH:mm:ss")
            End If

            ' 戻り値
            AppendElement = element

        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Color) As XmlElement
            ' Color wrapper, with an empty color skipped.
            Return AppendElement(parent, name, value, False)
        End Function

        ''' <summary>XML要素を作成します。</summary>
        Public Shared Function AppendElement(ByVal parent As XmlElement, ByVal name As String, ByVal value As Color, ByVal alwaysAppend As Boolean) As XmlElement

            Dim element As XmlElement = Nothing
            ' Emptiness is judged by the shared SdoTools.IsColorEmpty check.
            If (SdoTools.IsColorEmpty(value) = False) OrElse alwaysAppend Then
                element = AppendElement(parent, name)

                ' Starts as an empty string, so an empty color forced by alwaysAppend produces an
                ' element with no text instead of a number.
                Dim innerText As String = ""
                If (SdoTools.IsColorEmpty(value) = False) Then
                    ' A non-empty color becomes its signed ARGB integer, the same text the
                    ' attribute overload writes.
                    innerText = value.ToArgb().ToString()
                End If
                element.InnerText = innerText

            End If

            ' 戻り値
            AppendElement = element

        End Function

        ''' <summary>XML要素を作成します (子供がいる場合のみ)。</summary>
        Public Shared Sub AppendElementIsChild(ByVal parent As XmlElement, ByVal child As XmlElement)
            ' Lets a caller build a detached child, fill it with the skipping writers above, and
            ' attach it only if at least one attribute or child node was kept, so empty wrapper
            ' elements never reach the output. The child must come from the same document as
            ' parent, because AppendChild rejects nodes from another document.
            If child.Attributes.Count <> 0 OrElse child.ChildNodes.Count <> 0 Then
                parent.AppendChild(child)
            End If
        End Sub

        '========================================================================================
        '==　XML属性値　取得
        '========================================================================================

        ''' <summary>XML属性の値を取得します。</summary>
        Public Shared Function GetAttributeValueString(ByVal parent As XmlElement, ByVal name As String) As String
            ' Returns "" rather than Nothing when the attribute is absent, matching the empty
            ' string that the writers skip.
            Return GetAttributeValue(parent, name, "")
        End Function

        ''' <summary>XML属性の値を取得します。</summary>
        Public Shared Function GetAttributeValueByte(ByVal parent As XmlElement, ByVal name As String) As Byte
            ' CByte(0) selects the Byte overload of GetAttributeValue. A plain 0 would resolve to
            ' the Integer one and then need a narrowing conversion.
            Return GetAttributeValue(parent, name, CByte(0))
        End Function

        ''' <summary>XML属性の値を取得します。</summary>
        Public Shared Function GetAttributeValueShort(ByVal parent As XmlElement, ByVal name As String) As Short
            ' CShort(0) selects the Short overload in the same way.
            Return GetAttributeValue(parent, name, CShort(0))
        End Function

        ''' <summary>XML属性の値を取得します。</summary>
        Public Shared Function GetAttributeValueInteger(ByVal parent As XmlElement, ByVal name As String) As Integer
            ' The literal 0 is an Integer, so the Integer overload is chosen.
            Return GetAttributeValue(parent, name, 0)
        End Function

        ''' <summary>XML属性の値を取得します。</summary>
        Public Shared Function GetAttributeValueSingle(ByVal parent As XmlElement, ByVal name As String) As Single
            ' The F suffix makes the literal a Single, so the Single overload is chosen. R and D
            ' do the same for Double and Decimal below.
            Return GetAttributeValue(parent, name, 0F)
        End Function

        ''' <summary>XML属性の値を取得します。</summary>
        Public Shared Function GetAttributeValueDouble(ByVal parent As XmlElement, ByVal name As String) As Double
            Return GetAttributeValue(parent, name, 0R)
        End Function

        ''' <summary>XML属性の値を取得します。</summary>
        Public Shared Function GetAttributeValueDecimal(ByVal parent As XmlElement, ByVal name As String) As Decimal
            Return GetAttributeValue(parent, name, 0D)
        End Function

        ''' <summary>XML属性の値を取得します。</summary>
        Public Shared Function GetAttributeValueBoolean(ByVal parent As XmlElement, ByVal name As String) As Boolean
            ' False is the default, matching the Boolean writers, which skip False.
            Return GetAttributeValue(parent, name, False)
        End Function

        ''' <summary>XML属性の値を取得します。</summary>
        Public Shared Function GetAttributeValueDate(ByVal parent As XmlElement, ByVal name As String) As Date
            ' Date.MinValue is the default, matching the date that the writers leave out.
            Return GetAttributeValue(parent, name, Date.MinValue)
        End Function

        ''' <summary>XML属性の値を取得します。</summary>
        Public Shared Function GetAttributeValueColor(ByVal parent As XmlElement, ByVal name As String) As Color
            ' Color.Empty is the default, the value the color writers treat as empty.
            Return GetAttributeValue(parent, name, Color.Empty)
        End Function

        ''' <summary>XML属性の値を取得します。</summary>
        Public Shared Function GetAttributeValue(ByVal element As XmlElement, ByVal name As String, ByVal defaultValue As String) As String

            ' The default is assigned first and replaced only when the attribute exists. An
            ' attribute that is present with an empty value returns "", not the default.
            GetAttributeValue = defaultValue
            ' GetAttributeNode matches the qualified name and returns Nothing when the attribute
            ' is absent, which is the only case that falls back to defaultValue.
            Dim attribute As XmlAttribute = element.GetAttributeNode(name)
            If (attribute Is Nothing = False) Then
                GetAttributeValue = attribute.Value
            End If

        End Function

        ''' <summary>XML属性の値を取得します。(バイト値)</summary>
        Public Shared Function GetAttributeValue(ByVal element As XmlElement, ByVal name As String, ByVal defaultValue As Byte) As Byte

            GetAttributeValue = defaultValue
            Dim attribute As XmlAttribute = element.GetAttributeNode(name)
            If (attribute Is Nothing = False) Then
                ' Interpreting the stored text is left to ConvertValue. Once the attribute exists,
                ' defaultValue is no longer used, whatever the text holds.
                GetAttributeValue = ConvertValue.ToByte(attribute.Value)
            End If

        End Function

        ''' <summary>XML属性の値を取得します。(短整数値)</summary>
        Public Shared Function GetAttributeValue(ByVal element As XmlElement, ByVal name As String, ByVal defaultValue As Short) As Short

            GetAttributeValue = defaultValue
            Dim attribute As XmlAttribute = element.GetAttributeNode(name)
            If (attribute Is Nothing = False) Then
                ' Same lookup-then-convert shape as the Byte overload, with ConvertValue.ToShort.
                GetAttributeValue = ConvertValue.ToShort(attribute.Value)
            End If

        End Function

        ''' <summary>XML属性の値を取得します。(整数値)</summary>
        Public Shared Function GetAttributeValue(ByVal element As XmlElement, ByVal name As String, ByVal defaultValue As Integer) As Integer

            GetAttributeValue = defaultValue
            Dim attribute As XmlAttribute = element.GetAttributeNode(name)
            If (attribute Is Nothing = False) Then
                ' The Integer text written by AppendAttribute or WriteAttribute is read back here
                ' through ConvertValue.ToInt.
                GetAttributeValue = ConvertValue.ToInt(attribute.Value)
            End If

        End Function

        ''' <summary>XML属性の値を取得します。(単精度浮動小数点数値)</summary>
        Public Shared Function GetAttributeValue(ByVal element As XmlElement, ByVal name As String, ByVal defaultValue As Single) As Single

            GetAttributeValue = defaultValue
            Dim attribute As XmlAttribute = element.GetAttributeNode(name)
            If (attribute Is Nothing = False) Then
                ' Reads the Single text through ConvertValue.ToSingle. That text was written with
                ' the culture of the machine that saved it.
                GetAttributeValue = ConvertValue.ToSingle(attribute.Value)
            End If

        End Function

        ''' <summary>XML属性の値を取得します。(倍精度浮動小数点数値)</summary>
        Public Shared Function GetAttributeValue(ByVal element As XmlElement, ByVal name As String, ByVal defaultValue As Double) As Double

            GetAttributeValue = defaultValue
            Dim attribute As XmlAttribute = element.GetAttributeNode(name)
            If (attribute Is Nothing = False) Then
                GetAttributeValue = ConvertValue.ToDouble(attribute.Value)
            End If

        End Function

        ''' <summary>XML属性の値を取得します。(１０進数値)</summary>
        Public Shared Function GetAttributeValue(ByVal element As XmlElement, ByVal name As String, ByVal defaultValue As Decimal) As Decimal

            GetAttributeValue = defaultValue
            Dim attribute As XmlAttribute = element.GetAttributeNode(name)
            If (attribute Is Nothing = False) Then
                ' Decimal text, including any trailing zeros such as "0.50", goes to
                ' ConvertValue.ToDecimal.
                GetAttributeValue = ConvertValue.ToDecimal(attribute.Value)
            End If

        End Function

        ''' <summary>XML属性の値を取得します。(論理値)</summary>
        Public Shared Function GetAttributeValue(ByVal element As XmlElement, ByVal name As String, ByVal defaultValue As Boolean) As Boolean

            GetAttributeValue = defaultValue
            Dim attribute As XmlAttribute = element.GetAttributeNode(name)
            If (attribute Is Nothing = False) Then
                ' The "True"/"False" text written by the Boolean overloads goes to
                ' ConvertValue.ToBool.
                GetAttributeValue = ConvertValue.ToBool(attribute.Value)
            End If

        End Function

        ''' <summary>XML属性の値を取得します。</summary>
        Public Shared Function GetAttributeValue(ByVal element As XmlElement, ByVal name As String, ByVal defaultValue As Date) As Date

            GetAttributeValue = defaultValue
            Dim attribute As XmlAttribute = element.GetAttributeNode(name)
            If (attribute Is Nothing = False) Then
                ' Text in the yyyy/MM/dd HH:mm:ss pattern written by the Date overloads is parsed
                ' by ConvertValue.ToDate.
                GetAttributeValue = ConvertValue.ToDate(attribute.Value)
            End If

        End Function

        ''' <summary>XML属性の値を取得します。</summary>
        Public Shared Function GetAttributeValue(ByVal element As XmlElement, ByVal name As String, ByVal defaultValue As Color) As Color

            ' Colors are read back as the ARGB integer the color writers store, so the default
            ' matters only when the attribute is missing.
            GetAttributeValue = defaultValue

            Dim attribute As XmlAttribute = element.GetAttributeNode(name)
            If (attribute Is Nothing = False) Then

                ' The attribute text is first read as an Integer, so "-65536" gives -65536.
                Dim argb As Integer = ConvertValue.ToInt(attribute.Value)
                ' An ARGB of 0 (fully transparent black) is treated as no color and returned as
                ' Color.Empty.
                If (argb = 0) Then
                    GetAttributeValue = Color.Empty
                Else
                    ' FromArgb rebuilds the color from the packed integer, so -65536 gives opaque
                    ' red. The result is an unnamed color: it matches the original in ToArgb, but
                    ' = against a named color such as Color.Red is False.
                    GetAttributeValue = System.Drawing.Color.FromArgb(argb)
                End If

            End If

        End Function

        '========================================================================================
        '==　XML要素　取得
        '========================================================================================

        ''' <summary>XML要素を取得します。</summary>
        Public Shared Function GetChildElement(ByVal parent As XmlElement, ByVal name As String) As XmlElement

            ' Returns the first direct child whose Name equals name, or Nothing. Deeper
            ' descendants are not searched.
            GetChildElement = Nothing
            For Each element As XmlElement In parent.ChildNodes
                If (element.Name = name) Then
                    GetChildElement = element
                    ' Exit For stops at the first match, so when names repeat, the earliest child
                    ' wins.
                    Exit For
                End If
            Next

        End Function

        '========================================================================================
        '==　XML要素値　取得
        '========================================================================================

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValueString(ByVal parent As XmlElement, ByVal name As String) As String
            ' Each typed element reader passes the default that the matching writer would have
            ' skipped, as the attribute readers do.
            Return GetElementValue(parent, name, "")
        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValueByte(ByVal parent As XmlElement, ByVal name As String) As Byte
            ' CByte(0) picks the Byte overload of GetElementValue rather than the Integer one.
            Return GetElementValue(parent, name, CByte(0))
        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValueShort(ByVal parent As XmlElement, ByVal name As String) As Short
            ' CShort(0) picks the Short overload.
            Return GetElementValue(parent, name, CShort(0))
        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValueInteger(ByVal parent As XmlElement, ByVal name As String) As Integer
            Return GetElementValue(parent, name, 0)
        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValueSingle(ByVal parent As XmlElement, ByVal name As String) As Single
            ' The F, R and D suffixes pick the Single, Double and Decimal overloads.
            Return GetElementValue(parent, name, 0F)
        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValueDouble(ByVal parent As XmlElement, ByVal name As String) As Double
            Return GetElementValue(parent, name, 0R)
        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValueDecimal(ByVal parent As XmlElement, ByVal name As String) As Decimal
            Return GetElementValue(parent, name, 0D)
        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValueBoolean(ByVal parent As XmlElement, ByVal name As String) As Boolean
            Return GetElementValue(parent, name, False)
        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValueDate(ByVal parent As XmlElement, ByVal name As String) As Date
            ' Date.MinValue mirrors the date that the writers omit.
            Return GetElementValue(parent, name, Date.MinValue)
        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValueColor(ByVal parent As XmlElement, ByVal name As String) As Color
            ' Color.Empty mirrors the color that the writers omit.
            Return GetElementValue(parent, name, Color.Empty)
        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValueImage(ByVal parent As XmlElement, ByVal name As String) As SdoImageInfo

            ' Returns Nothing when the child is absent or when its text cannot be turned into an
            ' image.
            GetElementValueImage = Nothing
            If (ContainsChildElement(parent, name) = True) Then
                Try
                    ' parent(name) is the XmlElement indexer, which returns the first child
                    ' element with that name, the same child ContainsChildElement found. The Try
                    ' also absorbs any exception raised while reading that text.
                    GetElementValueImage = XmlTextToSdoImage(parent(name).InnerText)
                Catch
                End Try
            End If

        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValue(ByVal parent As XmlElement, ByVal name As String, ByVal defaultValue As String) As String

            ' Returns the child's InnerText, which joins the text of the child and all its
            ' descendants. An element that is present but empty yields "" rather than the default.
            GetElementValue = defaultValue
            If (ContainsChildElement(parent, name) = True) Then
                GetElementValue = parent(name).InnerText
            End If

        End Function

        ''' <summary>XML要素の値を取得します。(バイト値)</summary>
        Public Shared Function GetElementValue(ByVal parent As XmlElement, ByVal name As String, ByVal defaultValue As Byte) As Byte

            GetElementValue = defaultValue
            If (ContainsChildElement(parent, name) = True) Then
                ' The child is looked up twice, once by ContainsChildElement and once by the
                ' indexer. Both take the first child whose Name matches, so they agree.
                GetElementValue = ConvertValue.ToByte(parent(name).InnerText)
            End If

        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValue(ByVal parent As XmlElement, ByVal name As String, ByVal defaultValue As Short) As Short

            GetElementValue = defaultValue
            If (ContainsChildElement(parent, name) = True) Then
                ' Same presence check, then ConvertValue.ToShort on the text.
                GetElementValue = ConvertValue.ToShort(parent(name).InnerText)
            End If

        End Function

        ''' <summary>XML要素の値を取得します。(整数値)</summary>
        Public Shared Function GetElementValue(ByVal parent As XmlElement, ByVal name As String, ByVal defaultValue As Integer) As Integer

            GetElementValue = defaultValue
            If (ContainsChildElement(parent, name) = True) Then
                ' Presence check, then ConvertValue.ToInt on the text.
                GetElementValue = ConvertValue.ToInt(parent(name).InnerText)
            End If

        End Function

        ''' <summary>XML要素の値を取得します。(単精度浮動小数点数値)</summary>
        Public Shared Function GetElementValue(ByVal parent As XmlElement, ByVal name As String, ByVal defaultValue As Single) As Single

            GetElementValue = defaultValue
            If (ContainsChildElement(parent, name) = True) Then
                ' Presence check, then ConvertValue.ToSingle on the text.
                GetElementValue = ConvertValue.ToSingle(parent(name).InnerText)
            End If

        End Function

        ''' <summary>XML要素の値を取得します。(倍精度浮動小数点数値)</summary>
        Public Shared Function GetElementValue(ByVal parent As XmlElement, ByVal name As String, ByVal defaultValue As Double) As Double

            GetElementValue = defaultValue
            If (ContainsChildElement(parent, name) = True) Then
                GetElementValue = ConvertValue.ToDouble(parent(name).InnerText)
            End If

        End Function

        ''' <summary>XML要素の値を取得します。(１０進数値)</summary>
        Public Shared Function GetElementValue(ByVal parent As XmlElement, ByVal name As String, ByVal defaultValue As Decimal) As Decimal

            GetElementValue = defaultValue
            If (ContainsChildElement(parent, name) = True) Then
                ' Presence check, then ConvertValue.ToDecimal on the text.
                GetElementValue = ConvertValue.ToDecimal(parent(name).InnerText)
            End If

        End Function

        ''' <summary>XML要素の値を取得します。(論理値)</summary>
        Public Shared Function GetElementValue(ByVal parent As XmlElement, ByVal name As String, ByVal defaultValue As Boolean) As Boolean

            GetElementValue = defaultValue
            If (ContainsChildElement(parent, name) = True) Then
                ' Presence check, then ConvertValue.ToBool on the text.
                GetElementValue = ConvertValue.ToBool(parent(name).InnerText)
            End If

        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValue(ByVal parent As XmlElement, ByVal name As String, ByVal defaultValue As Date) As Date

            GetElementValue = defaultValue
            If (ContainsChildElement(parent, name) = True) Then
                ' Presence check, then ConvertValue.ToDate on the text.
                GetElementValue = ConvertValue.ToDate(parent(name).InnerText)
            End If

        End Function

        ''' <summary>XML要素の値を取得します。</summary>
        Public Shared Function GetElementValue(ByVal parent As XmlElement, ByVal name As String, ByVal defaultValue As Color) As Color

            GetElementValue = defaultValue
            If (ContainsChildElement(parent, name) = True) Then
                ' Unlike the attribute reader, which rebuilds the color itself with FromArgb, this
                ' passes the whole element text to ConvertValue.ToColor.
                GetElementValue = ConvertValue.ToColor(parent(name).InnerText)
            End If

        End Function

        '========================================================================================
        '==　XML書込み用　作成
        '========================================================================================

        ''' <summary>XML書込み用を作成します。</summary>
        Public Shared Function CreateXmlDocument() As XmlDocument
            ' UTF-8 is the encoding when none is given.
            Return CreateXmlDocument(System.Text.Encoding.UTF8)
        End Function

        ''' <summary>XML書込み用を作成します。</summary>
        Public Shared Function CreateXmlDocument(ByVal encoding As System.Text.Encoding) As XmlDocument

            Dim xmlDoc As XmlDocument
            xmlDoc = New XmlDocument
            ' WebName gives the encoding's IANA name, such as "utf-8", and the Nothing standalone
            ' argument leaves out the standalone attribute. When the document is later saved to a
            ' file path, XmlDocument takes its output encoding from this declaration.
            xmlDoc.AppendChild(xmlDoc.CreateXmlDeclaration("1.0", encoding.WebName, Nothing))
            ' The document holds only the declaration, so callers add the root element themselves.
            CreateXmlDocument = xmlDoc

        End Function

        '========================================================================================
        '==　ファイル操作
        '========================================================================================

        ''' <summary>ファイルが読み取り専用かを調べます。</summary>
        Public Shared Function IsFileReadOnly(ByVal filePath As String) As Boolean

            ' Starts as True, so any failure to open the file for writing, such as denied access,
            ' a file held open elsewhere or an invalid path, reports it as read-only.
            IsFileReadOnly = True
            Try
                Dim fileStream As FileStream
                ' File.OpenWrite creates the file when it does not exist, so a new path in a
                ' writable folder returns False and leaves an empty file there.
                fileStream = File.OpenWrite(filePath)
                If (fileStream Is Nothing = False) Then
                    ' The stream is closed at once, because only the ability to open it matters.
                    fileStream.Close()
                    IsFileReadOnly = False
                End If
            Catch
            End Try

        End Function

        ''' <summary>XMLファイルの読み込みを行います。</summary>
        Public Shared Function LoadXml(ByVal filePath As String) As XmlDocument

            ' Nothing means either the file is missing, which stays silent, or loading failed,
            ' which is shown to the user first.
            LoadXml = Nothing

            If (File.Exists(filePath) = True) Then

                LoadXml = New XmlDocument()
                Try
                    ' Load parses the whole file. Malformed XML or a read error raises an
                    ' exception that is handled below.
                    LoadXml.Load(filePath)
                Catch e As Exception
                    ' The message combines the exception text with the file path after a blank
                    ' line.
                    Dim message As String = e.Message & System.Environment.NewLine & System.Environment.NewLine & "ファイル名: '" & filePath & "'"
                    ' The message box uses the application's product name as its caption and
                    ' blocks until the user dismisses it.
                    MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' The partly loaded document is discarded, so callers get either a fully
                    ' loaded tree or Nothing.
                    LoadXml = Nothing
                End Try

            End If

        End Function

        ''' <summary>XMLファイルの書き込みを行います。</summary>
        Public Shared Function SaveXml(ByVal document As XmlDocument, ByVal filePath As String) As Boolean
            ' Without createFolder, the target folder must already exist for the save to succeed.
            Return SaveXml(document, filePath, False)
        End Function

        ''' <summary>XMLファイルの書き込みを行います。</summary>
        Public Shared Function SaveXml(ByVal document As XmlDocument, ByVal filePath As String, ByVal createFolder As Boolean) As Boolean

            ' Starts as success, and only a caught exception turns it to False.
            SaveXml = True

            Try

                If (createFolder = True) Then
                    ' GetDirectoryName strips the file name, so for a\b\c.xml the folder a\b is
                    ' created, including any missing parent folders.
                    Dim folderPath As String = IO.Path.GetDirectoryName(filePath)
                    If (IO.Directory.Exists(folderPath) = False) Then
                        IO.Directory.CreateDirectory(folderPath)
                    End If
                End If

                ' Save overwrites any existing file at the path.
                document.Save(filePath)

            Catch e As Exception

                ' Errors from folder creation and from saving share this handler. The user sees
                ' the exception text and the path, and the caller gets only False.
                Dim message As String = e.Message & System.Environment.NewLine & System.Environment.NewLine & "ファイル名: '" & filePath & "'"
                MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                SaveXml = False

            End Try

        End Function

        '========================================================================================
        '==　要素操作
        '========================================================================================

        ''' <summary>XML子要素を含んでいるかを調べます。</summary>
        Public Shared Function ContainsChildElement(ByVal parent As XmlElement, ByVal name As String) As Boolean

            ' A linear scan over direct children only. Every GetElementValue overload calls it
            ' before reading the child through the indexer.
            ContainsChildElement = False
            For Each element As XmlElement In parent.ChildNodes
                If (element.Name = name) Then
                    ContainsChildElement = True
                    ' Stops at the first child with the name.
                    Exit For
                End If
            Next

        End Function

        ''' <summary>XML属性を含んでいるかを調べます。</summary>
        Public Shared Function ContainsAttribute(ByVal element As XmlElement, ByVal name As String) As Boolean
            ' GetAttributeNode is used instead of GetAttribute, because GetAttribute returns ""
            ' for a missing attribute, and an attribute present with an empty value must still
            ' count as present.
            Return (element.GetAttributeNode(name) Is Nothing = False)
        End Function

        '========================================================================================
        '==　画像関係
        '========================================================================================

        ''' <summary>XMLテキストをSdoImageInfoに変換します。</summary>
        Public Shared Function XmlTextToSdoImage(ByVal xmlText As String) As SdoImageInfo

            ' Any failure, in ConvertValue.ToBytes or in SdoImageInfo.FromImageBytes, is swallowed
            ' and Nothing is returned.
            XmlTextToSdoImage = Nothing
            Try
                ' The text is first turned into bytes by ConvertValue.ToBytes, and those bytes are
                ' then made into the image.
                XmlTextToSdoImage = SdoImageInfo.FromImageBytes(ConvertValue.ToBytes(xmlText))
            Catch
            End Try

        End Function

        '========================================================================================
        '==　書込み関係
        '========================================================================================

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As String)
            ' The XmlWriter overloads produce the same text as the tree-based ones but stream it.
            ' They must be called right after WriteStartElement and before any content, since
            ' XmlWriter accepts attributes only in that position.
            WriteAttribute(writer, name, value, False)
        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As String, _
                                         ByVal alwaysAppend As Boolean)

            ' The skip test runs before the writer is touched, so an omitted value leaves nothing
            ' in the output.
            If (value Is Nothing = False AndAlso value.Length <> 0) OrElse alwaysAppend Then
                writer.WriteAttributeString(name, value)
            End If

        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Byte)
            ' A Byte of 0 is not written unless forced.
            WriteAttribute(writer, name, value, False)
        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Byte, _
                                         ByVal alwaysAppend As Boolean)

            If (value <> 0) OrElse alwaysAppend Then
                ' Same digits as AppendAttribute, so streamed and tree-built files read back
                ' alike.
                writer.WriteAttributeString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Short)
            ' Short wrapper, zero omitted by default.
            WriteAttribute(writer, name, value, False)
        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Short, _
                                         ByVal alwaysAppend As Boolean)

            If (value <> 0) OrElse alwaysAppend Then
                writer.WriteAttributeString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Integer)
            ' Integer wrapper, zero omitted by default.
            WriteAttribute(writer, name, value, False)
        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Integer, _
                                         ByVal alwaysAppend As Boolean)

            If (value <> 0) OrElse alwaysAppend Then
                writer.WriteAttributeString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Single)
            ' Single wrapper, zero omitted by default.
            WriteAttribute(writer, name, value, False)
        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Single, _
                                         ByVal alwaysAppend As Boolean)

            If (value <> 0) OrElse alwaysAppend Then
                ' Culture-dependent ToString, as in the tree-based Single overloads.
                writer.WriteAttributeString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Double)
            WriteAttribute(writer, name, value, False)
        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Double, _
                                         ByVal alwaysAppend As Boolean)

            If (value <> 0) OrElse alwaysAppend Then
                ' Negative zero is skipped and NaN is written.
                writer.WriteAttributeString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Decimal)
            WriteAttribute(writer, name, value, False)
        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Decimal, _
                                         ByVal alwaysAppend As Boolean)

            If (value <> 0) OrElse alwaysAppend Then
                ' Decimal keeps its scale in the text, so 1.50 is written as "1.50".
                writer.WriteAttributeString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Boolean)
            WriteAttribute(writer, name, value, False)
        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Boolean, _
                                         ByVal alwaysAppend As Boolean)

            ' Only True is written unless alwaysAppend forces False.
            If value OrElse alwaysAppend Then
                writer.WriteAttributeString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Date)
            WriteAttribute(writer, name, value, False)
        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Date, _
                                         ByVal alwaysAppend As Boolean)

            If (value <> Date.MinValue) OrElse alwaysAppend Then
                ' Same pattern as AppendAttribute, so the text reaches ConvertValue.ToDate in the
                ' same form whichever path wrote it.
                writer.WriteAttributeString(name, value.ToString("yyyy/MM/dd HH:mm:ss"))
            End If

        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Color)
            WriteAttribute(writer, name, value, False)
        End Sub

        ''' <summary>XML属性の値を書き込みます。</summary>
        Public Shared Sub WriteAttribute(ByVal writer As XmlWriter, _
                                         ByVal name As String, ByVal value As Color, _
                                         ByVal alwaysAppend As Boolean)

            ' Emptiness is judged by the same SdoTools.IsColorEmpty check as the tree-based
            ' overloads.
            If (SdoTools.IsColorEmpty(value) = False) OrElse alwaysAppend Then

                ' Starts as "" so that a forced empty color is written as an empty attribute
                ' value, not a number.
                Dim innerText As String = ""
                If (SdoTools.IsColorEmpty(value) = False) Then
                    innerText = value.ToArgb().ToString()
                End If
                ' A non-empty color is written as its signed ARGB integer, such as "-65536" for
                ' opaque red.
                writer.WriteAttributeString(name, innerText)

            End If

        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As String)
            ' WriteElementString writes a complete element (start tag, escaped text, end tag), so
            ' it can be called anywhere element content is allowed, including after other child
            ' elements.
            WriteElement(writer, name, value, False)
        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As String, _
                                       ByVal alwaysAppend As Boolean)

            ' With alwaysAppend True and an empty string, an element with no text is emitted.
            If (value Is Nothing = False AndAlso value.Length <> 0) OrElse alwaysAppend Then
                writer.WriteElementString(name, value)
            End If

        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Byte)
            ' A Byte of 0 writes no element unless forced.
            WriteElement(writer, name, value, False)
        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Byte, _
                                       ByVal alwaysAppend As Boolean)

            If (value <> 0) OrElse alwaysAppend Then
                writer.WriteElementString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Short)
            WriteElement(writer, name, value, False)
        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Short, _
                                       ByVal alwaysAppend As Boolean)

            If (value <> 0) OrElse alwaysAppend Then
                ' Nonzero Short values, including negative ones, are written.
                writer.WriteElementString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Integer)
            WriteElement(writer, name, value, False)
        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Integer, _
                                       ByVal alwaysAppend As Boolean)

            If (value <> 0) OrElse alwaysAppend Then
                ' Integer digits match AppendElement's text.
                writer.WriteElementString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Single)
            WriteElement(writer, name, value, False)
        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Single, _
                                       ByVal alwaysAppend As Boolean)

            If (value <> 0) OrElse alwaysAppend Then
                ' Culture-dependent text, as in the other Single overloads.
                writer.WriteElementString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Double)
            WriteElement(writer, name, value, False)
        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Double, _
                                       ByVal alwaysAppend As Boolean)

            If (value <> 0) OrElse alwaysAppend Then
                ' Negative zero is skipped and NaN is written, as in the other Double overloads.
                writer.WriteElementString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Decimal)
            WriteElement(writer, name, value, False)
        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Decimal, _
                                       ByVal alwaysAppend As Boolean)

            If (value <> 0) OrElse alwaysAppend Then
                ' 0.00 is skipped because Decimal equality ignores scale.
                writer.WriteElementString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Boolean)
            WriteElement(writer, name, value, False)
        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Boolean, _
                                       ByVal alwaysAppend As Boolean)

            If value OrElse alwaysAppend Then
                ' The element text is "True" or "False".
                writer.WriteElementString(name, value.ToString())
            End If

        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Date)
            WriteElement(writer, name, value, False)
        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Date, _
                                       ByVal alwaysAppend As Boolean)

            If (value <> Date.MinValue) OrElse alwaysAppend Then
                ' Same date pattern as the other writers in this class.
                writer.WriteElementString(name, value.ToString("yyyy/MM/dd HH:mm:ss"))
            End If

        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Color)
            WriteElement(writer, name, value, False)
        End Sub

        ''' <summary>XML要素の値を書き込みます。</summary>
        Public Shared Sub WriteElement(ByVal writer As XmlWriter, _
                                       ByVal name As String, ByVal value As Color, _
                                       ByVal alwaysAppend As Boolean)

            If (SdoTools.IsColorEmpty(value) = False) OrElse alwaysAppend Then
                ' Starts empty, so a forced empty color produces an element with empty text, as
                ' the Color overload of AppendElement does.
                Dim innerText As String = ""
                If (SdoTools.IsColorEmpty(value) = False) Then
                    innerText = value.ToArgb().ToString()
                End If
                ' The element text is the signed ARGB integer, or "" for an empty color that was
                ' forced out.
                writer.WriteElementString(name, innerText)
            End If

        End Sub

    End Class

End Namespace
