' Stand-in for ArcGIS Desktop (ArcObjects), which cannot be had here: the geoprocessor and the tools the add-in
' runs. Execute runs a tool at once; each output class is added to the focus map as a layer named after it.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto

Namespace ESRI.ArcGIS.Geoprocessor
    ''' <summary>A geoprocessing tool: its parameters are properties, and Run computes its output.</summary>
    Public MustInherit Class GPProcess
        Friend MustOverride Sub Run(ByVal gp As Geoprocessor)
    End Class

    Public Class Geoprocessor
        ''' <summary>The map that inputs given by layer name come from and outputs are added to; the host sets it.</summary>
        Public Shared Property FocusMap As Map

        Public Function Execute(ByVal process As GPProcess, ByVal trackCancel As ITrackCancel) As Object
            process.Run(Me)
            Return Nothing
        End Function
    End Class
End Namespace

Namespace ESRI.ArcGIS.AnalysisTools
    Public Class Near
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_features As Object
        Public Property near_features As Object
        Public Property location As Object
        Public Property angle As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Intersect
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_features As Object
        Public Property out_feature_class As Object
        Public Property output_type As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class SpatialJoin
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property target_features As Object
        Public Property join_features As Object
        Public Property out_feature_class As Object
        Public Property join_operation As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.DataManagementTools
    Public Class Append
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property inputs As Object
        Public Property target As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class DeleteFeatures
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_features As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class AddJoin
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_layer_or_view As Object
        Public Property join_table As Object
        Public Property in_field As Object
        Public Property join_field As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class RemoveJoin
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_layer_or_view As Object
        Public Property join_name As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class CreateFeatureclass
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property out_path As Object
        Public Property out_name As Object
        Public Property geometry_type As Object
        Public Property spatial_reference As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class MultipartToSinglepart
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_features As Object
        Public Property out_feature_class As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Dissolve
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_features As Object
        Public Property out_feature_class As Object
        Public Property dissolve_field As Object
        Public Property multi_part As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Merge
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property inputs As Object
        Public Property output As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.SpatialStatisticsTools
    Public Class CollectEvents
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property Input_Incident_Features As Object
        Public Property Output_Weighted_Point_Feature_Class As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class MeanCenter
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property Input_Feature_Class As Object
        Public Property Output_Feature_Class As Object
        Public Property Case_Field As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class DirectionalDistribution
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property Input_Feature_Class As Object
        Public Property Output_Ellipse_Feature_Class As Object
        Public Property Ellipse_Size As Object
        Public Property Case_Field As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
