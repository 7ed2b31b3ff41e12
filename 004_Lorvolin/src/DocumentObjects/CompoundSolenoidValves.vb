' Keyed collection of the compound solenoid valves of one tubing system; the constructor hands the
' document and tubing system to the base and tags the collection with the 集合電磁弁 object type.
Option Explicit On

Namespace DocumentObjects
    ''' <summary>
    ''' 集合電磁弁コレクション
    ''' </summary>
    <Serializable()> _
    Public Class CompoundSolenoidValves
        Inherits SpgDocumentCountKeyCollectionBase(Of CompoundSolenoidValves, _
                                                       CompoundSolenoidValve)

#Region "オブジェクトの作成、初期化"

        Sub New(ByVal document As Document, ByVal ts As TubingSystem)

            MyBase.New(document, ts)
            _objectType = PpgGlobalModule.ObjectTypeKeys.集合電磁弁
        End Sub

#End Region

#Region "プロパティ、メソッド"


        ''' <summary>
        ''' 集合電磁弁オブジェクトの生成
        ''' </summary>
        ''' <param name="key">集合電磁弁キー</param>
        ''' <returns>集合電磁弁オブジェクト</returns>
        Protected Overrides Function CreateItem(ByVal key As Integer) As Object


            ' Factory override that binds each new valve to this collection, whose TubingSystem
            ' the valve later uses to place its shape.
            Return New CompoundSolenoidValve(Me, key)

        End Function


#End Region

    End Class
End Namespace
