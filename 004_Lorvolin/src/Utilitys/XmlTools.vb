' XML helpers over System.Xml. CreateXmlDocument starts a document with a UTF-8 declaration.
' LoadXml and SaveXml report failures in a message box, worded by application mode, instead of
' throwing. The remaining functions read and append child elements and attributes. Readers return
' a default (an empty string, a caller-given value or Nothing) when the node is missing. The
' value-taking appenders add nothing and return Nothing for empty input, so callers must check the
' result before using it.
Imports Belnedex.DrawingObjects
Imports System.Windows.Forms
Imports System.Xml
Imports System.IO
Imports Lorvolin.Utilitys

Namespace Utilitys

    ''' <summary>
    ''' Xml関数を集めた定型関数パッケージ
    ''' </summary>
    ''' <remarks></remarks>
    Public Module XmlTools

#Region "変数定義"

        ''' <summary>
        ''' XML ReadIOイベント引数
        ''' </summary>
        ''' <remarks></remarks>
        Public SdoReadXmlIOArgs As SdoReadXmlIOArgs = Nothing

        ''' <summary>
        ''' XML WriteIOイベント引数
        ''' </summary>
        ''' <remarks></remarks>
        Public SdoWriteXmlIOArgs As SdoWriteXmlIOArgs = Nothing

#End Region

#Region "XMLドキュメント関連"

        ''' <summary>
        ''' XmlDocumentオブジェクトを作成します。
        ''' </summary>
        ''' <returns>XmlDocumentオブジェクト</returns>
        ''' <remarks>XML宣言を挿入したXmlDocumentオブジェクトを作成します。</remarks>
        Public Function CreateXmlDocument() As XmlDocument
            Dim document As New XmlDocument

            ' The declaration is the first child, so Save writes an XML header with version 1.0
            ' and UTF-8 encoding; the root element must be appended after it.
            document.AppendChild(document.CreateXmlDeclaration("1.0", "UTF-8", Nothing))

            Return document
        End Function

        ''' <summary>
        ''' 指定されたファイルパスにあるファイルが読み取り専用かを取得します.
        ''' </summary>
        ''' <param name="filePath">読み取り専用かを確認するファイルパス</param>
        ''' <returns>読み取り専用ならTrue, それ以外はFalse</returns>
        Public Function IsFileReadOnly(filePath As String) As Boolean
            ' A missing file reports False rather than throwing.
            If File.Exists(filePath) Then
                ' Masks the ReadOnly flag out of the attribute bits; any other flags set on the
                ' file do not affect the result.
                If (CInt(File.GetAttributes(filePath)) And FileAttributes.ReadOnly) > 0 Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' XMLドキュメントを読み込みます。
        ''' </summary>
        ''' <param name="filePath">ファイルパス</param>
        ''' <returns>読み込んだXmlDocumentオブジェクト</returns>
        ''' <remarks>ファイルが存在しないか、読み込みに失敗した場合は[Nothing]を返します。</remarks>
        Public Function LoadXml(filePath As String, Optional applicationMode As Root.ApplicationModeKeys = Root.ApplicationModeKeys.海外版) As XmlDocument
            ' Returns Nothing in two cases: silently when the file does not exist, or after a
            ' message box when loading fails.
            Dim document As XmlDocument = Nothing
            If File.Exists(filePath) Then
                document = New XmlDocument
                Try
                    document.Load(filePath)

                Catch exp As Exception
                    Dim msg As String = ""
                    ' For a mode not listed here msg stays empty, so the message box shows no
                    ' text.
                    Select Case applicationMode
                        Case Root.ApplicationModeKeys.国内
                            msg = exp.Message & Environment.NewLine & Environment.NewLine & "ファイル名: '" & filePath & "'"
                        Case Root.ApplicationModeKeys.海外版
                            msg = exp.Message & Environment.NewLine & Environment.NewLine & "File name: '" & filePath & "'"
                    End Select
                    MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    ' Cleared so that the caller never receives a partly loaded document.
                    document = Nothing
                End Try
            End If

            Return document
        End Function

        ''' <summary>
        ''' XMLドキュメントを書き込みます。
        ''' </summary>
        ''' <param name="document">書き込むXmlDocumentオブジェクト</param>
        ''' <param name="filePath">ファイルパス</param>
        ''' <returns>保存が実行できた場合は[True]</returns>
        ''' <remarks></remarks>
        Public Function SaveXml(document As XmlDocument, filePath As String, applicationMode As Root.ApplicationModeKeys) As Boolean
            ' Passes createFolder as False, so the target folder must already exist. Unlike the
            ' four-argument overload, this one requires the mode.
            Return SaveXml(document, filePath, False, applicationMode)
        End Function

        ''' <summary>
        ''' XMLドキュメントを書き込みます。
        ''' </summary>
        ''' <param name="document">書き込むXmlDocumentオブジェクト</param>
        ''' <param name="filePath">ファイルパス</param>
        ''' <param name="createFolder">フォルダが無い時に作成する[True]</param>
        ''' <returns>保存が実行できた場合は[True]</returns>
        ''' <remarks></remarks>
        Public Function SaveXml(document As XmlDocument, filePath As String, createFolder As Boolean, Optional applicationMode As Root.ApplicationModeKeys = Root.ApplicationModeKeys.海外版) As Boolean
            ' ret changes only in the Catch block, so True means Save completed without an
            ' exception.
            Dim ret As Boolean = True
            Try
                ' 上書き保存する場合はそのフォルダが存在しないとエラーになる
                If createFolder Then
                    ' Creates the missing folder, including any missing parent folders, before
                    ' saving.
                    Dim folderPath As String = System.IO.Path.GetDirectoryName(filePath)
                    If Not System.IO.Directory.Exists(folderPath) Then
                        System.IO.Directory.CreateDirectory(folderPath)
                    End If
                End If
                ' Overwrites an existing file at filePath.
                document.Save(filePath)
            Catch exp As Exception
                Dim msg As String = ""
                Select Case applicationMode
                    Case Root.ApplicationModeKeys.国内
                        msg = exp.Message & Environment.NewLine & Environment.NewLine & "ファイル名: '" & filePath & "'"
                    Case Root.ApplicationModeKeys.海外版
                        msg = exp.Message & Environment.NewLine & Environment.NewLine & "File name: '" & filePath & "'"
                End Select
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                ' Any failure, including a Nothing document or a folder that cannot be created,
                ' ends here with False instead of an exception.
                ret = False
            End Try
            Return ret
        End Function

#End Region

#Region "XML要素関連"

        ''' <summary>
        ''' 指定された親要素の属性値を取得します。
        ''' </summary>
        ''' <param name="parent">親要素</param>
        ''' <param name="name">キー属性名</param>
        ''' <returns>属性値</returns>
        ''' <remarks>指定されたキー属性が存在しない場合は空文字が返されます。</remarks>
        Public Function GetValue(parent As XmlElement, name As String) As String
            ' Reads an attribute, not a child element; a missing attribute gives "".
            Return GetAttributeValue(parent, name)
        End Function

        ''' <summary>
        ''' 親要素の属性値を追加します。
        ''' </summary>
        ''' <param name="parent">親要素</param>
        ''' <param name="name">キー属性名</param>
        ''' <param name="value">値</param>
        ''' <returns>追加した子要素</returns>
        <System.Runtime.CompilerServices.Extension()> Public Function AppendValue(parent As XmlElement, name As String, value As String) As XmlAttribute
            ' An extension method, so it can be called as element.AppendValue(name, value). An
            ' empty or Nothing value adds nothing and returns Nothing.
            Return AppendAttribute(parent, name, value)
        End Function

#End Region

#Region "要素含有関数"

        ''' <summary>
        ''' 親要素が、指定された名前の子要素を含んでいるかを返します。
        ''' </summary>
        ''' <param name="parent">親要素</param>
        ''' <param name="name">子要素名</param>
        ''' <returns>子要素を含んでいれば[True]</returns>
        Public Function ContainsChildElement(parent As XmlElement, name As String) As Boolean
            Dim contains As Boolean = False
            ' Only element children are compared. Text, comment and other child nodes are skipped.
            For Each subNode As XmlNode In parent.ChildNodes
                ' Stops at the first match; a parent without children gives False.
                If subNode.NodeType = XmlNodeType.Element AndAlso subNode.Name = name Then
                    contains = True
                    Exit For
                End If
            Next
            Return contains
        End Function

        ''' <summary>
        ''' 指定された名前の属性を含んでいるかを返します。
        ''' </summary>
        ''' <param name="element">要素</param>
        ''' <param name="name">属性名</param>
        ''' <returns>含まれていればTrue, それ以外はFalse</returns>
        Public Function ContainsAttribute(element As XmlElement, name As String) As Boolean
            ' An attribute that is present but empty still counts as contained.
            Return (element.GetAttributeNode(name) IsNot Nothing)
        End Function
#End Region

#Region "子要素取得関数"

        ''' <summary>
        ''' 親要素から、指定された名前の子要素を取得します。
        ''' </summary>
        ''' <param name="parent">親要素</param>
        ''' <param name="name">子要素名</param>
        ''' <returns>発見された子要素</returns>
        ''' <remarks>指定された名前の子要素が存在しない場合は[Nothing]が返されます。</remarks>
        Public Function GetChildElement(parent As XmlElement, name As String) As XmlElement
            Dim subElement As XmlElement = Nothing
            ' Every child node is cast to XmlElement, so parent must hold only element children. Only
            ' the first child with the name is returned.
            For Each child As XmlElement In parent.ChildNodes
                If child.Name = name Then
                    subElement = child
                    Exit For
                End If
            Next
            ' Nothing is returned when no child matches or when the parent has no children.
            Return subElement
        End Function

        ''' <summary>
        ''' 子要素からInnerTextを取得します。
        ''' </summary>
        ''' <param name="parent">親要素</param>
        ''' <param name="name">子要素名</param>
        ''' <returns>InnerText</returns>
        ''' <remarks>指定された名前の子要素が存在しない場合は空文字が返されます。</remarks>
        Public Function GetElementInnerText(parent As XmlElement, name As String) As String
            ' Uses "" as the default, so a missing child and an empty child cannot be told apart.
            Return GetElementInnerText(parent, name, "")
        End Function

        ''' <summary>
        ''' 子要素からInnerTextを取得します。
        ''' </summary>
        ''' <param name="parent">親要素</param>
        ''' <param name="name">子要素名</param>
        ''' <param name="defaultInnerText">InnerTextがnullのとき返す文字列</param>
        ''' <returns>InnerText</returns>
        ''' <remarks>指定された名前の子要素が存在しない場合は[defaultInnerText]が返されます。</remarks>
        Public Function GetElementInnerText(parent As XmlElement, name As String, defaultInnerText As String) As String
            Dim value As String = defaultInnerText
            ' The existence check comes first because parent(name) yields Nothing for a missing
            ' child, and reading InnerText from it would throw. For <a><b>x</b></a>, name "b"
            ' gives "x" and name "c" gives the default.
            If ContainsChildElement(parent, name) Then
                ' The indexer takes the first child element with this name. An empty <b/> gives
                ' "", not the default.
                value = parent(name).InnerText
            End If
            Return value
        End Function

        ''' <summary>
        ''' 子要素から属性値を取得します。
        ''' </summary>
        ''' <param name="element">子要素</param>
        ''' <param name="name">属性名</param>
        ''' <returns>属性値</returns>
        ''' <remarks>指定された属性が存在しない場合は空文字が返されます。</remarks>
        Public Function GetAttributeValue(element As XmlElement, name As String) As String
            ' Uses "" as the default, so a missing attribute and an empty one cannot be told
            ' apart.
            Return GetAttributeValue(element, name, "")
        End Function

        ''' <summary>
        ''' 子要素から属性値を取得します。
        ''' </summary>
        ''' <param name="element">子要素</param>
        ''' <param name="name">属性名</param>
        ''' <param name="defaultValue">属性がない場合に返す文字列</param>
        ''' <returns>属性値</returns>
        ''' <remarks>指定された属性が存在しない場合は[defaultValue]が返されます。</remarks>
        Public Function GetAttributeValue(element As XmlElement, name As String, defaultValue As String) As String
            Dim value As String = defaultValue
            Dim attribute As XmlAttribute = element.GetAttributeNode(name)
            ' Only a missing attribute yields defaultValue; an attribute with value "" returns "".
            If attribute IsNot Nothing Then
                value = attribute.Value
            End If
            Return value
        End Function

#End Region

#Region "子要素追加関数"


        ''' <summary>
        ''' 親要素に、指定された名前の子要素を追加します。
        ''' </summary>
        ''' <param name="parent">親要素</param>
        ''' <param name="name">子要素名</param>
        ''' <returns>追加した子要素</returns>
        <System.Runtime.CompilerServices.Extension()> Public Function AppendElement(parent As XmlElement, name As String) As XmlElement
            ' Creating the element from the parent's OwnerDocument ties it to the same document,
            ' which AppendChild requires; it is added as the last child.
            Dim subElement As XmlElement = parent.OwnerDocument.CreateElement(name)
            parent.AppendChild(subElement)
            Return subElement
        End Function

        ''' <summary>
        ''' 親要素に、指定された値を持つ指定された名前の子要素を追加します。
        ''' </summary>
        ''' <param name="parent">親要素</param>
        ''' <param name="name">子要素名</param>
        ''' <param name="innerText">値</param>
        ''' <returns>追加した子要素</returns>
        <System.Runtime.CompilerServices.Extension()> Public Function AppendElement(parent As XmlElement, name As String, innerText As String) As XmlElement
            Dim subElement As XmlElement = Nothing

            ' Nothing or empty text creates no element and returns Nothing, so calls chained on
            ' the result must check it first.
            If innerText IsNot Nothing AndAlso innerText.Length <> 0 Then
                subElement = AppendElement(parent, name)
                subElement.InnerText = innerText
            End If

            Return subElement
        End Function

        ''' <summary>
        ''' 子要素が属性またはchildNodesを持っていれば親要素に追加します.
        ''' </summary>
        ''' <param name="parent">親要素</param>
        ''' <param name="child">親要素に追加する子要素</param>
        ''' <remarks></remarks>
        Public Sub AppendElementIsChild(parent As XmlElement, child As XmlElement)
            ' An element with neither attributes nor child nodes is dropped. The child must come
            ' from the parent's document, or AppendChild throws.
            If child.Attributes.Count <> 0 OrElse child.ChildNodes.Count <> 0 Then
                parent.AppendChild(child)
            End If
        End Sub

        ''' <summary>
        ''' 要素に空の属性を追加します.
        ''' </summary>
        ''' <param name="element">要素</param>
        ''' <param name="name">属性名</param>
        ''' <returns>追加した属性</returns>
        ''' <remarks></remarks>
        Public Function AppendAttribute(element As XmlElement, name As String) As XmlAttribute
            Dim attribute As XmlAttribute = element.OwnerDocument.CreateAttribute(name)
            ' Append replaces any existing attribute with the same name, so repeated calls never
            ' leave duplicates; the new attribute's value is empty.
            element.Attributes.Append(attribute)
            Return attribute
        End Function

        ''' <summary>
        ''' 要素に属性を追加します.
        ''' </summary>
        ''' <param name="element">要素</param>
        ''' <param name="name">属性名</param>
        ''' <param name="value">値</param>
        ''' <returns>追加した属性</returns>
        ''' <remarks></remarks>
        Public Function AppendAttribute(element As XmlElement, name As String, value As String) As XmlAttribute
            Dim attribute As XmlAttribute = Nothing
            ' Follows the same rule as AppendElement: an empty or Nothing value adds no attribute
            ' and returns Nothing.
            If value IsNot Nothing AndAlso value.Length <> 0 Then
                attribute = AppendAttribute(element, name)
                attribute.Value = value
            End If
            Return attribute
        End Function
#End Region

    End Module
End Namespace
