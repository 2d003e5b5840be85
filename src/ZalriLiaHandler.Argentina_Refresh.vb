Imports EarthSoft.EDP
Partial Public Class ZalriLiaHandler
    Inherits EddCustomHandler
    
    ''' <summary>
    ''' Runs when a cell in a row changes and re-runs the edit's AfterCellUpdate on the cells in
    ''' that row whose checks depend on the changed column. Parameters are typed Object, so e.Cell
    ''' and edp.AfterCellUpdate bind late and need Option Strict Off. Columns with no case below are
    ''' left alone.
    ''' </summary>
    Private Sub Argentina_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        
        ' The key is lowercased before matching, so every case label must be all lowercase and
        ' spelled exactly as the key, accents, spaces and brackets included. For example,
        ' "tipo_muestra (n/b/d)" only matches with the space and the brackets. Cells.Item still
        ' uses the column's own spelling.
        Select Case e.Cell.Column.Key.ToString.ToLower()
            
            ' The detected flag rechecks only free cyanide. Station and matrix changes recheck the
            ' same ten field cells. Each field value and its unit column recheck each other, so a
            ' unit change revalidates the value already entered.
            Case "cn_detectado"   
                '0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("CN_Libre"))
                
                '0.3.0 Edit End
				 
			Case "código_de_la_estación"   
                '0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Temperatura_ambiente"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Temperatura_del_Agua"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("DO_Campo"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("pH_CAMPO"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("COND_Campo"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TDS_Campo"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Turbidez"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Caudal"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("CN_Libre"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Na_porcentaje"))
                
                '0.3.0 Edit End
				
			Case "código_matriz_de_muestra"   
                '0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Temperatura_ambiente"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Temperatura_del_Agua"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("DO_Campo"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("pH_CAMPO"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("COND_Campo"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TDS_Campo"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Turbidez"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Caudal"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("CN_Libre"))
                
                '0.3.0 Edit End
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("Na_porcentaje"))
                
                '0.3.0 Edit End
				
			Case "cond_campo"   
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("COND_Campo_Unidad"))
                
                '0.3.0 Edit End
				
			Case "cond_campo_unidad"   
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("COND_Campo"))
                
                '0.3.0 Edit End
				
			Case "tds_campo_unidad"   
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("TDS_Campo"))
                
                '0.3.0 Edit End
				
			Case "tipo_muestra (n/b/d)"   
				
				'0.3.0 Edit Begin            
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("codigo_madre_muestra"))
                
                '0.3.0 Edit End
				
        End Select
    End Sub
    
End Class
