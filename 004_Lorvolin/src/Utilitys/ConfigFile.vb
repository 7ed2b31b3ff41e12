' Stores settings in an XML file as a tree of keys, values and attributes. A key is a path of
' nested elements split on KeySeparator and found under the document root. Its values are the
' child elements of the last key element, and attributes sit on those value elements. The
' constructor loads the file and then attaches handlers to the document's change events, so any
' later edit clears the saved flag, which Save checks before writing. Getters fall back to the
' caller's default when the root, key, value or attribute is missing. Setters create any missing
' key elements. A value is addressed either by name (the first child with that name) or by its
' position among the key element's child nodes.
Imports System.Xml

Namespace Utilitys
    Public Class ConfigFile
        Implements IDisposable

        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            Call Me.Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Only drops the document references and does not save, so callers must call Save first to
        ''' keep changes. After this, _xmlRoot is Nothing, so the guarded reads return their
        ''' defaults and the guarded writes do nothing.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If _disposed = False Then
                _xmlDocument = Nothing
                _xmlRoot = Nothing
                _disposed = True
            End If
        End Sub
#Region " 宣言 "
        ''' <summary>
        ''' Shared by every instance, so changing it changes how all keys are split. With "\", the
        ''' key "a\b\c" means the nested elements a, then b, then c.
        ''' </summary>
        Public Shared KeySeparator As String = "\"

        Protected _disposed As Boolean = False
        Protected _folderPath As String = ""
        Protected _fileName As String = ""
        Protected _filePath As String = ""
        Protected _readOnly As Boolean = False
        Protected _xmlDocument As XmlDocument = Nothing
        Protected _xmlRoot As XmlElement = Nothing
        ''' <summary>
        ''' True after a load or a successful save. The three node-change handlers at the end of the
        ''' class set it to False.
        ''' </summary>
        Protected _seved As Boolean = True
#End Region
#Region " プロパティ "
        Private disposedValue As Boolean
        Private _applicationMode As Root.ApplicationModeKeys

        ''' <summary>
        ''' フォルダパス取得
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FolderPath() As String
            Get
                Return _folderPath
            End Get
        End Property

        ''' <summary>
        ''' ファイル名取得
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FileName() As String
            Get
                Return _fileName
            End Get
        End Property

        ''' <summary>
        ''' ファイルパス取得
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FilePath() As String
            Get
                Return _filePath
            End Get
        End Property
#End Region
#Region " コンストラクタ/デストラクタ "
        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="filePath"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal filePath As String, ByVal readOnlyValue As Boolean, ByVal applicationMode As Root.ApplicationModeKeys)
            ' The read-only flag is kept even when no path is given. With a null or empty path
            ' nothing loads and _xmlRoot stays Nothing, so reads return their defaults and writes
            ' do nothing.
            _readOnly = readOnlyValue
            If filePath Is Nothing Then
                Exit Sub
            End If
            If filePath.Length = 0 Then
                Exit Sub
            End If

            _filePath = filePath
            _folderPath = IO.Path.GetDirectoryName(filePath)
            _fileName = IO.Path.GetFileName(filePath)
            _applicationMode = applicationMode
            ' Load runs before the handlers are attached, so the nodes that Load creates for a new
            ' document do not mark it as unsaved.
            Load()
            ' In read-only mode, a file that fails to load leaves no document, so no handlers are
            ' attached.
            If Not _xmlDocument Is Nothing Then
                AddHandler _xmlDocument.NodeChanged, AddressOf Me.xmlDocument_NodeChanged
                AddHandler _xmlDocument.NodeInserted, AddressOf Me.xmlDocument_NodeInserted
                AddHandler _xmlDocument.NodeRemoved, AddressOf Me.xmlDocument_NodeRemoved
            End If
        End Sub

#End Region
#Region " 内部メソッド(ロード・セーブ) "
        ''' <summary>
        ''' ロード
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub Load()
            If _filePath.Length = 0 Then
                Exit Sub
            End If

            ' A Nothing result is treated as "no usable file". A writable instance then starts an
            ' empty document with a "configuration" root element. A read-only instance keeps both
            ' the document and the root as Nothing.
            _xmlDocument = XmlTools.LoadXml(_filePath, Root.ApplicationModeKeys.海外版)
            If _xmlDocument Is Nothing Then
                If _readOnly = False Then
                    _xmlDocument = XmlTools.CreateXmlDocument()
                    _xmlRoot = _xmlDocument.CreateElement("configuration")
                    _xmlDocument.AppendChild(_xmlRoot)
                End If
            Else
                _xmlRoot = _xmlDocument.DocumentElement
            End If
            ' Set even for a newly created document, so Save writes nothing until some change is
            ' made. Constructing a writable instance therefore does not by itself create the file.
            _seved = True

        End Sub

        ''' <summary>
        ''' セーブ
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Save()
            ' Nothing is written when the instance is read-only, when it has no path, or when
            ' there is nothing unsaved.
            If _readOnly Then
                Exit Sub
            End If
            If _filePath.Length = 0 Then
                Exit Sub
            End If
            If _seved Then
                Exit Sub
            End If

            ' When XmlTools.SaveXml reports failure the flag stays False, so a later Save tries
            ' again.
            If XmlTools.SaveXml(_xmlDocument, _filePath, True, Root.ApplicationModeKeys.海外版) Then
                _seved = True
            End If

        End Sub
#End Region
#Region " 内部メソッド(キー) "
        ''' <summary>
        ''' キー名を構成ごとに分割した配列を返す
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <returns>複数の場合、先頭から現れる順番</returns>
        ''' <remarks></remarks>
        Protected Function GetKeyNames(ByVal keyName As String) As String()
            ' Empty entries are dropped, so leading, trailing and doubled separators are ignored:
            ' "\a\\b\" gives {"a", "b"}, and a key made only of separators gives an empty array.
            Return keyName.Split(New String() {KeySeparator}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        ''' <summary>
        ''' 存在するキーエレメント(もしくはNothing)を取得する
        ''' </summary>
        ''' <param name="parentElement"></param>
        ''' <param name="keyName">セパレータを含む場合、先頭から現れる順番</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function GetKey(ByVal parentElement As XmlElement, ByVal keyName As String) As XmlElement
            ' Walks down from parentElement one key segment at a time and stops with Nothing at
            ' the first segment that is missing. A key made only of separators yields no segments,
            ' so parentElement itself is returned.
            Dim keyElement As XmlElement = Nothing

            If parentElement Is Nothing Then
                GoTo EndProcess
            End If
            If keyName Is Nothing Then
                GoTo EndProcess
            End If
            If keyName.Length = 0 Then
                GoTo EndProcess
            End If

            keyElement = parentElement
            For Each keyNameString As String In GetKeyNames(keyName)
                If XmlTools.ContainsChildElement(keyElement, keyNameString) Then
                    ' The XmlElement indexer returns the first child element with that name, so
                    ' when names repeat the first one wins.
                    keyElement = keyElement(keyNameString)
                Else
                    keyElement = Nothing
                    Exit For
                End If
            Next

EndProcess:
            Return keyElement
        End Function

        ''' <summary>
        ''' キーを構成し存在する最後のエレメント(もしくはNothing)を返す
        ''' </summary>
        ''' <param name="parentElement"></param>
        ''' <param name="keyName">複数の場合、先頭から現れる順番</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function CreateKey(ByVal parentElement As XmlElement, ByVal keyName As String) As XmlElement
            ' Like GetKey, but it appends each missing segment and reuses each one that exists,
            ' then returns the last element. A null, empty or separator-only key returns Nothing,
            ' because keyElement is never assigned.
            Dim keyElement As XmlElement = Nothing

            If keyName Is Nothing Then
                GoTo EndProcess
            End If
            If keyName.Length = 0 Then
                GoTo EndProcess
            End If

            Dim e As XmlElement = parentElement
            For Each keyNameString As String In GetKeyNames(keyName)
                If XmlTools.ContainsChildElement(e, keyNameString) = False Then
                    ' The element is created by the owning document, so appending it fires
                    ' NodeInserted and marks the file as unsaved.
                    keyElement = _xmlDocument.CreateElement(keyNameString)
                    e.AppendChild(keyElement)
                Else
                    keyElement = e(keyNameString)
                End If
                e = keyElement
            Next

EndProcess:
            Return keyElement
        End Function

        ''' <summary>
        ''' キーの存在を返す
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ContainKey(ByVal keyName As String) As Boolean
            Dim result As Boolean = False
            ' GetKey returns Nothing for a Nothing root, so this is False when no document is
            ' loaded.
            If GetKey(_xmlRoot, keyName) Is Nothing = False Then
                result = True
            End If
            Return result
        End Function


        ''' <summary>
        ''' キーに属する値名の存在を返す
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <param name="valueName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ContainValueName(ByVal keyName As String, ByVal valueName As String) As Boolean
            Dim result As Boolean = False
            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing = False Then
                If XmlTools.ContainsChildElement(keyElement, valueName) Then
                    result = True
                End If
            End If
            Return result
        End Function
        Public Function ContainValue(ByVal keyName As String, ByVal valueName As String, ByVal value As String) As Boolean
            Dim result As Boolean = False
            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing = False Then
                If XmlTools.ContainsChildElement(keyElement, valueName) Then
                    ' Only the first child with this name is compared, so a later duplicate
                    ' holding the wanted text is not found.
                    If keyElement.Item(valueName).InnerText = value Then
                        result = True
                    End If
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' 値が属性を持っているかを返す
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <param name="valueName"></param>
        ''' <param name="attrName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ContainAttr(ByVal keyName As String, ByVal valueName As String, ByVal attrName As String) As Boolean
            Dim result As Boolean = False
            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing = False Then
                If XmlTools.ContainsChildElement(keyElement, valueName) Then
                    If XmlTools.ContainsAttribute(keyElement.Item(valueName), attrName) Then
                        result = True
                    End If
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' キーとその中の値を削除する
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <remarks></remarks>
        Public Sub DeleteKey(ByVal keyName As String)
            If _xmlRoot Is Nothing Then
                Exit Sub
            End If
            ' Removing the key element removes its whole subtree, including nested keys and all
            ' their values.
            Dim keyElement As XmlNode = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing = False Then
                keyElement.ParentNode.RemoveChild(keyElement)
            End If
        End Sub

        ''' <summary>
        ''' キーに属する値の数を返す
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetValueCount(ByVal keyName As String) As Integer
            ' Exit Function returns the function's default of 0, the same as result.
            Dim result As Integer = 0
            If _xmlRoot Is Nothing Then
                Exit Function
            End If
            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing Then
                Exit Function
            End If
            ' Counts every child node, including text or comment nodes and not only elements. This
            ' is the same set that the index overloads address, so valid indexes run from 0 to
            ' this count minus 1.
            For Each valueElement As XmlNode In keyElement.ChildNodes
                result += 1
            Next
            Return result
        End Function
#End Region
#Region " 内部メソッド(値) "
        ''' <summary>
        ''' キーに属する値を削除する
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <param name="valueName"></param>
        ''' <remarks></remarks>
        Public Sub DeleteValue(ByVal keyName As String, ByVal valueName As String)
            ' Only the first child with this name is removed. Any later duplicates stay.
            If ContainValueName(keyName, valueName) = False Then
                Exit Sub
            End If
            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            keyElement.RemoveChild(keyElement(valueName))
        End Sub

        ''' <summary>
        ''' キーに属する値を削除する
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <param name="valueIndex"></param>
        ''' <remarks></remarks>
        Public Sub DeleteValue(ByVal keyName As String, ByVal valueIndex As Integer)
            If _xmlRoot Is Nothing Then
                Exit Sub
            End If
            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing Then
                Exit Sub
            End If
            ' An index out of range is ignored and nothing is removed.
            If valueIndex < 0 OrElse valueIndex >= keyElement.ChildNodes.Count Then
                Exit Sub
            End If
            keyElement.RemoveChild(keyElement.ChildNodes(valueIndex))
        End Sub

        ''' <summary>
        ''' 値を返す(無ければ、デフォルト値)
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <param name="valueName"></param>
        ''' <param name="defaultValue"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetValue(ByVal keyName As String, ByVal valueName As String, ByVal defaultValue As String) As String

            Dim result As String = defaultValue
            If _xmlRoot Is Nothing Then
                GoTo EndProcess
            End If

            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing Then
                GoTo EndProcess
            End If

            If Not XmlTools.ContainsChildElement(keyElement, valueName) Then
                GoTo EndProcess
            End If

            ' A value element that exists but is empty returns "", not the default.
            result = keyElement(valueName).InnerText

EndProcess:
            Return result
        End Function

        ''' <summary>
        ''' 値を返す(無ければ、Defaultvalue)
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <param name="valueIndex"></param>
        ''' <param name="defaultValue"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetValue(ByVal keyName As String, ByVal valueIndex As Integer, ByVal defaultValue As String) As String

            Dim result As String = defaultValue
            If _xmlRoot Is Nothing Then
                GoTo EndProcess
            End If

            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing Then
                GoTo EndProcess
            End If

            If valueIndex < 0 OrElse valueIndex >= keyElement.ChildNodes.Count Then
                GoTo EndProcess
            End If

            ' For a text node, InnerText is the text itself, so an index that lands on plain text
            ' also returns a string.
            result = keyElement.ChildNodes(valueIndex).InnerText

EndProcess:
            Return result
        End Function
        Public Function GetValue(ByVal keyName As String, ByVal valueName As String, ByVal defaultValue As Integer) As Integer
            Dim result As Integer = defaultValue
            ' The default is passed through as text, so a missing value parses back to the
            ' default: a default of 5 gives 5. Integer.TryParse writes 0 into result when parsing
            ' fails, so stored text "abc" gives 0, not 5.
            Integer.TryParse(GetValue(keyName, valueName, defaultValue.ToString), result)
            Return result
        End Function
        Public Function GetValue(ByVal keyName As String, ByVal valueIndex As Integer, ByVal defaultValue As Integer) As Integer
            Dim result As Integer = defaultValue
            Integer.TryParse(GetValue(keyName, valueIndex, defaultValue.ToString), result)
            Return result
        End Function
        Public Function GetValue(ByVal keyName As String, ByVal valueName As String, ByVal defaultValue As Boolean) As Boolean
            Dim result As Boolean = defaultValue
            ' As with the integer form, stored text that Boolean.TryParse rejects, such as "yes",
            ' gives False whatever the default is. A missing value gives the default.
            Boolean.TryParse(GetValue(keyName, valueName, defaultValue.ToString), result)
            Return result
        End Function
        Public Function GetValue(ByVal keyName As String, ByVal valueIndex As Integer, ByVal defaultValue As Boolean) As Boolean
            Dim result As Boolean = defaultValue
            Boolean.TryParse(GetValue(keyName, valueIndex, defaultValue.ToString), result)
            Return result
        End Function

        ''' <summary>
        ''' 値の属性を返す(無ければ、Defaultattr)
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <param name="valueName"></param>
        ''' <param name="attrName"></param>
        ''' <param name="defaultAttr"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAttr(ByVal keyName As String, ByVal valueName As String, ByVal attrName As String, ByVal defaultAttr As String) As String

            Dim result As String = defaultAttr
            If _xmlRoot Is Nothing Then
                GoTo EndProcess
            End If

            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing Then
                GoTo EndProcess
            End If

            If XmlTools.ContainsChildElement(keyElement, valueName) = False Then
                GoTo EndProcess
            End If

            Dim valueElement As XmlElement = keyElement(valueName)
            If XmlTools.ContainsAttribute(valueElement, attrName) = False Then
                GoTo EndProcess
            End If

            result = valueElement.Attributes(attrName).Value

EndProcess:
            Return result
        End Function

        ''' <summary>
        ''' 値の属性を返す(無ければ、Defaultattr)
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <param name="valueIndex"></param>
        ''' <param name="attrName"></param>
        ''' <param name="defaultAttr"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAttr(ByVal keyName As String, ByVal valueIndex As Integer, ByVal attrName As String, ByVal defaultAttr As String) As String

            Dim result As String = defaultAttr
            If _xmlRoot Is Nothing Then
                GoTo EndProcess
            End If

            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing Then
                GoTo EndProcess
            End If

            If valueIndex < 0 OrElse valueIndex >= keyElement.ChildNodes.Count Then
                GoTo EndProcess
            End If

            ' The node at this index may be text or a comment, which has no attributes, so a
            ' non-element also falls back to the default.
            Dim valueElement As XmlElement = TryCast(keyElement.ChildNodes(valueIndex), XmlElement)
            If valueElement Is Nothing OrElse XmlTools.ContainsAttribute(valueElement, attrName) = False Then
                GoTo EndProcess
            End If

            result = valueElement.Attributes(attrName).Value

EndProcess:
            Return result
        End Function
        Public Function GetAttr(ByVal keyName As String, ByVal valueName As String, ByVal attrName As String, ByVal defaultAttr As Integer) As Integer
            Dim result As Integer = defaultAttr
            ' Same as the integer GetValue overloads: a missing attribute gives the default, and
            ' attribute text that does not parse gives 0.
            Integer.TryParse(GetAttr(keyName, valueName, attrName, defaultAttr.ToString), result)
            Return result
        End Function
        Public Function GetAttr(ByVal keyName As String, ByVal valueIndex As Integer, ByVal attrName As String, ByVal defaultAttr As Integer) As Integer
            Dim result As Integer = defaultAttr
            Integer.TryParse(GetAttr(keyName, valueIndex, attrName, defaultAttr.ToString), result)
            Return result
        End Function
        Public Function GetAttr(ByVal keyName As String, ByVal valueName As String, ByVal attrName As String, ByVal defaultAttr As Boolean) As Boolean
            Dim result As Boolean = defaultAttr
            ' A missing attribute gives the default, and attribute text that Boolean.TryParse
            ' rejects gives False.
            Boolean.TryParse(GetAttr(keyName, valueName, attrName, defaultAttr.ToString), result)
            Return result
        End Function
        Public Function GetAttr(ByVal keyName As String, ByVal valueIndex As Integer, ByVal attrName As String, ByVal defaultAttr As Boolean) As Boolean
            Dim result As Boolean = defaultAttr
            Boolean.TryParse(GetAttr(keyName, valueIndex, attrName, defaultAttr.ToString), result)
            Return result
        End Function
        ''' <summary>
        ''' キーに値を追加する(同名の値があっても追加する)
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <param name="valueName"></param>
        ''' <param name="value"></param>
        ''' <remarks></remarks>
        Public Sub AddValue(ByVal keyName As String, ByVal valueName As String, ByVal value As String)
            ' Always appends a new element, even when one with this name already exists. After
            ' that, the by-name reads and writes reach only the first of the duplicates, and the
            ' later ones can be reached by index.
            If _xmlRoot Is Nothing Then
                Exit Sub
            End If
            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing Then
                ' A missing key path is created first, so adding a value to a new key needs no
                ' separate step.
                keyElement = CreateKey(_xmlRoot, keyName)
            End If
            Dim valueElement As XmlElement = _xmlDocument.CreateElement(valueName)
            valueElement.InnerText = value
            keyElement.AppendChild(valueElement)
        End Sub
        Public Sub AddValue(ByVal keyName As String, ByVal valueName As String, ByVal value As Integer)
            AddValue(keyName, valueName, value.ToString)
        End Sub
        Public Sub AddValue(ByVal keyName As String, ByVal valueName As String, ByVal value As Boolean)
            AddValue(keyName, valueName, value.ToString)
        End Sub

        ''' <summary>
        ''' 値をセットする(無ければ追加、あれば上書き)
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <param name="valueName"></param>
        ''' <param name="value"></param>
        ''' <remarks></remarks>
        Public Sub SetValue(ByVal keyName As String, ByVal valueName As String, ByVal value As String)
            If _xmlRoot Is Nothing Then
                Exit Sub
            End If

            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing Then
                keyElement = CreateKey(_xmlRoot, keyName)
            End If

            ' Looked up with GetKey, so the first existing child with this name is overwritten.
            ' When there is none, a new child is appended. Setting InnerText replaces any child
            ' content the element had.
            Dim valueElement As XmlElement = GetKey(keyElement, valueName)
            If valueElement Is Nothing Then
                valueElement = _xmlDocument.CreateElement(valueName)
                valueElement.InnerText = value
                keyElement.AppendChild(valueElement)
            Else
                valueElement.InnerText = value
            End If
        End Sub

        ''' <summary>
        ''' 値をセットする
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <param name="valueIndex"></param>
        ''' <param name="value"></param>
        ''' <remarks></remarks>
        Public Sub SetValue(ByVal keyName As String, ByVal valueIndex As Integer, ByVal value As String)
            If _xmlRoot Is Nothing Then
                Exit Sub
            End If

            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing Then
                ' The key is created even when the index then turns out to be out of range, so
                ' this call can leave a new empty key and mark the file as unsaved.
                keyElement = CreateKey(_xmlRoot, keyName)
            End If

            ' An index out of range changes no value.
            If valueIndex >= 0 AndAlso valueIndex < keyElement.ChildNodes.Count Then
                keyElement.ChildNodes(valueIndex).InnerText = value
            End If

        End Sub
        Public Sub SetValue(ByVal keyName As String, ByVal valueName As String, ByVal value As Integer)
            SetValue(keyName, valueName, value.ToString)
        End Sub
        Public Sub SetValue(ByVal keyName As String, ByVal valueIndex As Integer, ByVal value As Integer)
            SetValue(keyName, valueIndex, value.ToString)
        End Sub
        Public Sub SetValue(ByVal keyName As String, ByVal valueName As String, ByVal value As Boolean)
            SetValue(keyName, valueName, value.ToString)
        End Sub
        Public Sub SetValue(ByVal keyName As String, ByVal valueIndex As Integer, ByVal value As Boolean)
            SetValue(keyName, valueIndex, value.ToString)
        End Sub

        ''' <summary>
        ''' キーに値を追加する(同名の値があっても追加する)
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <param name="valueName"></param>
        ''' <param name="attrItems"></param>
        ''' <remarks></remarks>
        Public Sub AddValueAttr(ByVal keyName As String, ByVal valueName As String, ByVal attrItems As AttrItem())
            If _xmlRoot Is Nothing Then
                Exit Sub
            End If
            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing Then
                keyElement = CreateKey(_xmlRoot, keyName)
            End If
            ' The new element carries only attributes and no text. When the same attribute name
            ' appears twice in attrItems, XmlAttributeCollection.Append replaces the earlier one,
            ' so the last item wins.
            Dim valueElement As XmlElement = _xmlDocument.CreateElement(valueName)
            For Each attrItem As AttrItem In attrItems
                Dim attr As XmlAttribute = _xmlDocument.CreateAttribute(attrItem.Name)
                attr.Value = attrItem.Value
                valueElement.Attributes.Append(attr)
            Next
            keyElement.AppendChild(valueElement)
        End Sub

        ''' <summary>
        ''' 属性をセットする(無ければ追加、あれば上書き)
        ''' </summary>
        ''' <param name="keyName"></param>
        ''' <param name="valueName"></param>
        ''' <param name="attrName"></param>
        ''' <param name="attr"></param>
        ''' <remarks></remarks>
        Public Sub SetAttr(ByVal keyName As String, ByVal valueName As String, ByVal attrName As String, ByVal attr As String)

            If _xmlRoot Is Nothing Then
                Exit Sub
            End If

            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing Then
                keyElement = CreateKey(_xmlRoot, keyName)
            End If

            ' A missing value element is created with no text, only to carry the attribute.
            Dim valueElement As XmlElement = GetKey(keyElement, valueName)
            If valueElement Is Nothing Then
                valueElement = _xmlDocument.CreateElement(valueName)
                keyElement.AppendChild(valueElement)
            End If

            ' GetAttributeNode returns Nothing when the attribute is absent. In that case one is
            ' created, and otherwise its value is overwritten in place.
            Dim attrElement As XmlAttribute = valueElement.GetAttributeNode(attrName)
            If attrElement Is Nothing Then
                attrElement = _xmlDocument.CreateAttribute(attrName)
                valueElement.Attributes.Append(attrElement)
            End If
            attrElement.Value = attr

        End Sub
        Public Sub SetAttr(ByVal keyName As String, ByVal valueIndex As Integer, ByVal attrName As String, ByVal attr As String)

            If _xmlRoot Is Nothing Then
                Exit Sub
            End If

            Dim keyElement As XmlElement = GetKey(_xmlRoot, keyName)
            If keyElement Is Nothing Then
                keyElement = CreateKey(_xmlRoot, keyName)
            End If

            ' The index counts all child nodes, as in GetValueCount. An index out of range leaves
            ' every attribute unchanged.
            If valueIndex >= 0 AndAlso valueIndex < keyElement.ChildNodes.Count Then
                Dim valueElement As XmlElement = keyElement.ChildNodes(valueIndex)

                Dim attrElement As XmlAttribute = valueElement.GetAttributeNode(attrName)
                If attrElement Is Nothing Then
                    attrElement = _xmlDocument.CreateAttribute(attrName)
                    valueElement.Attributes.Append(attrElement)
                End If
                attrElement.Value = attr
            End If

        End Sub
        Public Sub SetAttr(ByVal keyName As String, ByVal valueName As String, ByVal attrName As String, ByVal attr As Integer)
            SetAttr(keyName, valueName, attrName, attr.ToString)
        End Sub
        Public Sub SetAttr(ByVal keyName As String, ByVal valueIndex As Integer, ByVal attrName As String, ByVal attr As Integer)
            SetAttr(keyName, valueIndex, attrName, attr.ToString)
        End Sub
        Public Sub SetAttr(ByVal keyName As String, ByVal valueName As String, ByVal attrName As String, ByVal attr As Boolean)
            SetAttr(keyName, valueName, attrName, attr.ToString)
        End Sub
        Public Sub SetAttr(ByVal keyName As String, ByVal valueIndex As Integer, ByVal attrName As String, ByVal attr As Boolean)
            SetAttr(keyName, valueIndex, attrName, attr.ToString)
        End Sub
#End Region

        '型は必要に応じて追加してください
        Public Class AttrItem
            ''' <summary>
            ''' A name and value pair that AddValueAttr turns into one XML attribute.
            ''' </summary>
            Public Name As String = ""
            Public Value As String = ""

            Public Sub New()
            End Sub

            Public Sub New(ByVal name As String, ByVal value As String)
                Me.Name = name
                Me.Value = value
            End Sub
        End Class

        ''' <summary>
        ''' Any change, insertion or removal anywhere in the document, including an attribute value
        ''' edit, marks it as unsaved so that the next Save writes it. The other two handlers do the
        ''' same.
        ''' </summary>
        Private Sub xmlDocument_NodeChanged(ByVal sender As Object, ByVal e As System.Xml.XmlNodeChangedEventArgs)
            _seved = False
        End Sub
        Private Sub xmlDocument_NodeInserted(ByVal sender As Object, ByVal e As System.Xml.XmlNodeChangedEventArgs)
            _seved = False
        End Sub
        Private Sub xmlDocument_NodeRemoved(ByVal sender As Object, ByVal e As System.Xml.XmlNodeChangedEventArgs)
            _seved = False
        End Sub
    End Class

End Namespace
