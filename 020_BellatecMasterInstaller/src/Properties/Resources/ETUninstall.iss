[InstallShield Silent]
Version=v7.00
File=Response File
[File Transfer]
OverwrittenReadOnly=NoToAll
[{}-DlgOrder]
Dlg0={}-SdWelcomeMaint-0
Count=3
Dlg1={}-MessageBox-0
Dlg2={}-SdFinishReboot-0
[{}-SdWelcomeMaint-0]
Result=303
[{}-MessageBox-0]
Result=6
[{}-SdFinishReboot-0]
Result=1
BootOption=0
