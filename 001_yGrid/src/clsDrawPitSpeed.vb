' Shows the pit speed limit window while the player's car is approaching the pits, passing it the
' track limit and the player's rounded speed, and hides it on any other surface.
Imports System.Windows.Forms
Imports LibLorbetoWin.Globals
Imports iRacingSdkWrapper

Public Class clsDrawPitSpeed
	Private fSpeed As New frmSpeedLimit

	Public Sub New()

	End Sub


	Public Sub Update()
		Try
			If cGlobals.Telem.PlayerTrackSurface.Value = TrackSurfaces.AproachingPits Then
				' Val reads only the leading number of the limit text, so any trailing units are
				' dropped.
				fSpeed.UpdateForm(CInt(Val(cWeekendInfo.TrackPitSpeedLimit)), CInt(Math.Round(cGlobals.PlayerSpeedKPHorMPH, 0)))
				If cGlobals.PlayerIsDriving AndAlso Not fSpeed.Visible Then
					fSpeed.ShowAndRestore()
				End If
			Else
				fSpeed.SaveAndHide()
			End If
		Catch ex As Exception
			cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
		End Try
	End Sub


	Public Sub SaveAndHide()
		fSpeed.SaveAndHide()
	End Sub

	Public Sub Show()
		fSpeed.ShowAndRestore()
	End Sub

	Public Sub Hide()
		fSpeed.SaveAndHide()
	End Sub

	Public Sub HideVisible()
		If fSpeed.Visible Then
			fSpeed.Visible = False
		End If
	End Sub
End Class
