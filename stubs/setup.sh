#!/usr/bin/env bash
# Stand-in for what the suite's installers leave on a Windows machine: registry keys (Mono's registry),
# data folders and sample inputs. Run once, as root, before a program or the tests start (README).
set -eu
here=$(cd "$(dirname "$0")/.." && pwd)
cd "$here"
reg=/etc/mono/registry/LocalMachine

# regval KEY NAME VALUE [TYPE]: one HKLM value, written as Mono's registry keeps it (key names lower-cased).
regval() {
  local dir="$reg/$(echo "$1" | tr '\\' '/' | tr '[:upper:]' '[:lower:]')" type=${4:-string}
  mkdir -p "$dir"
  [ -f "$dir/values.xml" ] || echo '<values></values>' > "$dir/values.xml"
  python3 - "$dir/values.xml" "$2" "$3" "$type" <<'PY'
import sys, xml.etree.ElementTree as ET
path, name, value, kind = sys.argv[1:]
root = ET.parse(path).getroot()
for v in root.findall('value'):
    if v.get('name') == name:
        root.remove(v)
v = ET.SubElement(root, 'value', name=name, type=kind); v.text = value
ET.ElementTree(root).write(path)
PY
}

# --- 004-007 CBT libraries and 030 STW Launchpad: what the SIS DVD, CBT and STW installers leave ---
# (uses $here and regval from stubs/setup.sh)
cbt_data=/usr/share/Bellatec
regval 'SOFTWARE\Bellatec Inc.\SIS\Paths' appfiles.path "$cbt_data/appfiles"
regval 'SOFTWARE\Bellatec Inc.\SIS\Paths' Path.to.config "$cbt_data/SIS/sis.ini"
regval 'SOFTWARE\Bellatec\CBT' Log_Location "$cbt_data/CBT/Log"
regval 'SOFTWARE\Bellatec\CBT' Log_MaxLogNum 3
mkdir -p "$cbt_data/appfiles/Indexes" "$cbt_data/appfiles/cbt" "$cbt_data/CBT/Log" "$cbt_data/STW/STWLaunchpadLog" \
  "$cbt_data/SIS/DVD" "$cbt_data/SIS/Network" "/Bellatec/STW/Application XML"
# SIS library index: DVD volume label per serial-number prefix.
cat > "$cbt_data/appfiles/Indexes/libvolum.xml" <<'XML'
<libvolum>
  <volume prefix="ABC" Label="SISDVD01012" />
  <volume prefix="XYZ" Label="SISDVD01012" />
  <volume prefix="DEF" Label="SISDVD02105" />
</libvolum>
XML
# SIS config: where SIS DVDs (or their copies) are found. The DVD drive stand-in is the folder
# SIS/DVD, holding the tag file of volume SISDVD01012 (DEF's volume SISDVD02105 is not inserted).
printf '[PATHS]\ndata.locations.list=%s\n' "$cbt_data/SIS/DVD" > "$cbt_data/SIS/sis.ini"
touch "$cbt_data/SIS/DVD/SISDVD012.tag"
# CBT data archive on the DVD app files (stand-in stubs/CBTData/cbtdata.exe) and its ini.
install -m 755 "$here/stubs/CBTData/cbtdata.exe" "$cbt_data/appfiles/cbt/cbtdata.exe"
printf '[spacereq]\n4096=52428800\n[version]\nminsw=1.0\ncurrdata=2024A\n' > "$cbt_data/appfiles/cbt/cbtdata.ini"
# Settings files as the installers leave them (kept when present).
[ -f "$cbt_data/CBT/CBTSettings.xml" ] || cat > "$cbt_data/CBT/CBTSettings.xml" <<XML
<?xml version="1.0"?>
<CBTSettings>
  <Setting key="InstalLocation" value="" />
  <Setting key="FlashDrive" value="" />
  <Setting key="FlashDriveIndex" value="" />
  <Setting key="ETInstalLocation" value="" />
  <Setting key="ETFDLocation" value="" />
  <Setting key="CBTDVDAppFilesUNCPath" value="" />
  <Setting key="CBTNetworkAppFilesUNCPath" value="$cbt_data/appfiles" />
  <Setting key="CBTNetworkDataUNCPath" value="$cbt_data/SIS/Network" />
</CBTSettings>
XML
[ -f "$cbt_data/STW/STWSettings.xml" ] || cat > "$cbt_data/STW/STWSettings.xml" <<'XML'
<?xml version="1.0"?>
<STWSettings>
  <Setting key="GlobalDataPref" value="dvd" />
  <Setting key="CBTWebPath" value="https://cbt.example" />
  <Setting key="SISWebPath" value="https://sis.example" />
  <Setting key="SISNetworkPath" value="https://sisnet.example" />
  <Setting key="AutoChangeETSelDisk" value="" />
</STWSettings>
XML
# STW Application XML (one per suite program on the launchpad; CBT reads sis.exe from cat06.xml).
# Mono's CommonProgramFiles is "", so the folder <CommonProgramFiles>\Bellatec\STW\Application XML is at /.
appxml() { printf '<application>\n  <launch name="%s" exe="%s" parameters="" url="" />\n</application>\n' "$2" "$3" > "/Bellatec/STW/Application XML/$1.xml"; }
appxml cat01 "SR" "$here/025_BellatecServiceReportServer/src/bin/Debug/net48/RptServer.exe"
appxml cat03 "TA" "$here/031_TechnicalAnalysis/src/bin/Debug/net48/TA.exe"
appxml cat06 "SIS" "$cbt_data/SIS/bin/sis.exe"
chmod -R a+rwX "$cbt_data/CBT" "$cbt_data/STW" "$cbt_data/appfiles/cbt"

# 016 SRUpload / 015 DBSUpload: the dealer database (DBS) stand-in, a SQLite database reached through
# unixODBC (libsqliteodbc) under the system DSN "DBS", built fresh from stubs/DealerDatabase/DBS.sql.
# Run from the repository root (as root).
DBS_DIR=/var/lib/dbs-standin
mkdir -p "$DBS_DIR"
odbcinst -q -d -n SQLite3 >/dev/null 2>&1 || printf '[SQLite3]\nDescription=SQLite3 ODBC Driver\nDriver=libsqlite3odbc.so\nSetup=libsqlite3odbc.so\n' | odbcinst -i -d -r
printf '[DBS]\nDescription=Dealer business system stand-in (SQLite)\nDriver=SQLite3\nDatabase=%s/DBS.sqlite\nTimeout=20000\n' "$DBS_DIR" | odbcinst -i -s -l -r
rm -f "$DBS_DIR/DBS.sqlite"
grep -v '^--' stubs/DealerDatabase/DBS.sql | isql -b DBS >/dev/null
chmod 666 "$DBS_DIR/DBS.sqlite"; chmod 777 "$DBS_DIR"
# The usage-statistics web service of 016 is a placeholder host: point its names at this machine, so no
# request leaves it (nothing listens there; the code only logs the failed request).
grep -q 'licensing.example' /etc/hosts || echo '127.0.0.1 licensing.example licensing-test.example devhost.example' >> /etc/hosts

# 021 VistaMigrationTool: what the old Service Tool left on the machine, for the migration to move:
# its registry settings (a few of the 132 entries the tool reads, under the debrand key
# HKLM\SOFTWARE\Bellatec Inc.\STW\Bellatec Electronic Technician and
# HKLM\SOFTWARE\Offboard Information Products\Common|Comet) and its data files (stubs/OldServiceTool:
# the program folder under "/Program Files" and the Comet data folder), and the suite's shared data folder
# <CommonApplicationData>/Offboard Information Products, where the tool moves the Comet user database.
# PUBLIC (Vista+) / ALLUSERSPROFILE (XP) name the shared data folder; the README sets them when starting
# the tool. Uses regval from stubs/setup.sh. Run from the repository root.
cp -r stubs/OldServiceTool/"Program Files"/. "/Program Files/"
mkdir -p "/usr/share/Offboard Information Products"
chmod -R a+rwX "/Program Files/Bellatec" "/Program Files/Offboard Information Products" "/usr/share/Offboard Information Products"
mkdir -p /home/Public && chmod a+rwx /home/Public
et='SOFTWARE\Bellatec Inc.\STW\Bellatec Electronic Technician'
regval "$et" Path "/Program Files/Bellatec/Electronic Technician/ET.exe"
regval "$et" ShowDecimalMismatchWarning 1
regval "$et\\CalInjectorTrim" Feedback True
regval "$et\\CustomerFlash" "Flash Directory" "/Program Files/Bellatec/Electronic Technician/Files/Flash"
regval "$et\\DatalogViewer" FILE "/Program Files/Bellatec/Electronic Technician/Datalog/run1.dlg"
regval "$et\\Driver Reward Settings\\Long Haul Settings" "Min Bonus" 5
regval "$et\\Toolbar" Button1 Flash
regval "$et\\Toolbar" Button2 Datalog
regval "$et\\EngineTuning" DisplayType Graph
regval "$et\\EngineTuning\\Mode:A1" Speed 1200
regval 'SOFTWARE\Offboard Information Products\Common' Language en-US
regval 'SOFTWARE\Offboard Information Products\Common' ComPortNum 3
regval 'SOFTWARE\Offboard Information Products\Common' ComAdaptType CA2
regval 'SOFTWARE\Offboard Information Products\Comet' DataDirectory "/Program Files/Offboard Information Products/Comet/Data"

# 022 SellaDor (log-sending wizard): what the outside Component Logger program leaves: its registry value
# HKLM SOFTWARE\Offboard Information Products\Component Logger\Path (the log folder) and a few ECM flash
# logs (*.olf: message type in columns 3-4; type 02 "Label: value" ECM lines after a 20-character prefix,
# 03 closes an ECM block, 04 is a critical error). Uses regval from stubs/setup.sh.
cl_logs="/usr/share/Bellatec/Component Logger"
mkdir -p "$cl_logs"
regval 'SOFTWARE\Offboard Information Products\Component Logger' Path "$cl_logs"
olf() { printf '  %s  10:15:%02d.000  %s\r\n' "$@"; }
{ olf 00 0 'Component Logger log started'
  olf 02 1 'Engine Control Module'
  olf 02 1 'ECM UID: 0x00A1'
  olf 02 1 'Software Group Part Number: 123-4567-00'
  olf 02 1 'Engine Serial Number: ENG12345'
  olf 02 1 'Device ID: 0x00'
  olf 02 1 'ECM Serial Number: 1234ABCD'
  olf 02 1 'Product ID: C15'
  olf 03 2 'Flash started'
  olf 02 3 'Transmission Control Module'
  olf 02 3 'Personality Module Part Number: 765-4321-01 [corrupt]'
  olf 02 3 'Device ID: 0x03'
  olf 02 3 'ECM Serial Number: 9876ZYXW'
  olf 02 3 'Product ID: CX31'
  olf 03 4 'Flash complete'
} > "$cl_logs/CL_FlashOK.olf"
{ olf 00 0 'Component Logger log started'
  olf 02 1 'Engine Control Module'
  olf 02 1 'Software Group Part Number: 222-3333-00'
  olf 02 1 'Device ID: 0x00'
  olf 02 1 'ECM Serial Number: 5555EEEE'
  olf 03 2 'Flash started'
  olf 04 3 'Flash failed: ECM did not respond'
} > "$cl_logs/CL_FlashFailed.olf"
{ olf 00 0 'Component Logger log started'
  olf 03 1 'Connection complete'
} > "$cl_logs/CL_Old.olf"
touch -d '30 days ago' "$cl_logs/CL_Old.olf"
chmod -R a+rwX "$cl_logs"

# 023 Pocket TA: the handheld's program folder \Program Files\Pocket TA\ (Registry.xml, language files,
# ProductFamily.xml, Measurement.xml, family templates in TAE\, Help.htm). With MONO_IOMAP=all the
# program's rooted paths land in "/Program Files/Pocket TA/". Run from the repository root. The device's
# \My Documents\, where Save As opens its dialog, lands in "/My Documents".
mkdir -p "/Program Files/Pocket TA" "/My Documents"
cp -r 023_TechnicalAnalysis/src/PocketTA/. "/Program Files/Pocket TA/"
chmod -R a+rwX "/Program Files/Pocket TA" "/My Documents"

# 031 Technical Analysis (TA.exe) with 010-012: what its installer leaves. The install key (named as the
# master installer 020 reads it) with the folders the program, its data layer (TA.db, made from 011's TA.sql
# on first use) and its log writer (TALOG_*.log) read, and the installed data under
# <CommonApplicationData>/Bellatec/TA: language file, authored family templates, tree images, help folder.
# Run from the repository root (as root).
TA_DIR=/usr/share/Bellatec/TA
TA_KEY='SOFTWARE\Bellatec Inc.\STW\APP_0D\General'
mkdir -p "$TA_DIR"/{Help,Images,Language,Authored,Database,Logos,Themes,Reports,log}
cp -r 031_TechnicalAnalysis/src/Install/. "$TA_DIR/"
regval "$TA_KEY" Location "$TA_DIR"
regval "$TA_KEY" Images "$TA_DIR/Images"
regval "$TA_KEY" LangXMLLocation "$TA_DIR/Language"
regval "$TA_KEY" Database "$TA_DIR/Database"
regval "$TA_KEY" Logos "$TA_DIR/Logos"
regval "$TA_KEY" Themes "$TA_DIR/Themes"
regval "$TA_KEY" DebrandFile "debrand.ini"
regval "$TA_KEY" TAReportXMLLoc "$TA_DIR/Reports"
regval "$TA_KEY" AUTHXMLLocation "$TA_DIR/Authored"
regval "$TA_KEY" Log_Location "$TA_DIR/log"
regval "$TA_KEY" Log_MaxLogNum 6 int
chmod -R a+rwX "$TA_DIR"

# 025 RptServer / 026 servicereport.dll: what the Service Report install leaves. Run from the repository root
# (as root), inside stubs/setup.sh (uses its regval).
# - HKLM SOFTWARE\Bellatec\Service Report\Directory: the install folder, with Rptxml (the XSL files of 026),
#   Executables (the build output of 025: RptServer.exe, servicereport.dll) and Help (the help file of 026).
# - CommonApplicationData\Bellatec\Service Report: the data tree (labels, language names, code lists, themes;
#   Database, Images, Temp, SpellCheck and Log start empty; the database is created by the program).
# - The keys where SIS and the ET/TA/DT tools leave their files for the report (SIS parts, application data).
SR_INSTALL="/opt/Bellatec/Service Report"
SR_DATA="/usr/share/Bellatec/Service Report"
mkdir -p "$SR_INSTALL/Help"
cp "$here/026_BellatecServiceReport/src/Help/ServiceReportHelp_0009.chm" "$SR_INSTALL/Help/"
ln -sfn "$here/026_BellatecServiceReport/src/Rptxml" "$SR_INSTALL/Rptxml"
ln -sfn "$here/025_BellatecServiceReportServer/src/bin/Debug/net48" "$SR_INSTALL/Executables"
regval 'SOFTWARE\Bellatec\Service Report' Directory "$SR_INSTALL/"
for d in Database Images LabelXML LangNameXML LangXML Preferences SpellCheck Temp Themes/Logos Log; do mkdir -p "$SR_DATA/$d"; done
cp -r "$here/026_BellatecServiceReport/src/AppData/." "$SR_DATA/"
chmod -R a+rwX "$SR_DATA"
mkdir -p /usr/share/Bellatec/SIS/PartsXML /usr/share/Bellatec/STW/AppXML
chmod -R a+rwX /usr/share/Bellatec/SIS /usr/share/Bellatec/STW
regval 'SOFTWARE\Bellatec Inc.\STW\APP_0C\General' InstLocation /usr/share/Bellatec/SIS
regval 'SOFTWARE\Bellatec Inc.\STW\APP_0C\General' XMLLLocation PartsXML
regval 'SOFTWARE\Bellatec Inc.\STW\General\AppXML' ETXMLFile /usr/share/Bellatec/STW/AppXML/ETData.xml
regval 'SOFTWARE\Bellatec Inc.\STW\General\AppXML' TAXMLFile /usr/share/Bellatec/STW/AppXML/TAData.xml
regval 'SOFTWARE\Bellatec Inc.\STW\General\AppXML' DTXMLFile /usr/share/Bellatec/STW/AppXML/DTData.xml

# 020 Master Installer: installer media for a run (the DVD layout: product folders beside
# MasterInstaller.exe, which is started from its own folder). Each product folder holds the
# InstallShield Setup.exe stand-in (file version 10.1.0.0 = the media version) and a package (.msi),
# a small text file of tables read by the Windows Installer stand-in (stubs/WindowsInstaller/Msi.cs).
# Needs the build of 020 (the README builds before this set-up). Run from the repository root.
MI_OUT="$here/020_BellatecMasterInstaller/src/bin/Debug/net48"
mi_media() { # folder setup-name package-name product-code version upgrade-code
  mkdir -p "$MI_OUT/$1"
  cp "$MI_OUT/Setup.exe" "$MI_OUT/$1/$2"
  printf 'Property\tProductCode\t%s\nProperty\tProductVersion\t%s\nProperty\tProductName\t%s\nProperty\tUpgradeCode\t%s\nProperty\tINSTALLDIR\t/opt/Bellatec/%s\n' \
    "$4" "$5" "$1" "$6" "$1" > "$MI_OUT/$1/$3"
}
mi_media "STW Launchpad" Setup.exe "STW Launchpad.msi" "{E68E4DC3-EDEC-415F-B24A-1C86C3E16B9F}" 10.1.0.0 ""
mi_media "ET" Setup.exe "Bellatec Electronic Technician 2009A v1.0-C10 (Build 1070).msi" "{5DEE1B81-A9B4-4857-B747-A07B8B23D976}" 10.1.0.0 "{04A89CC6-3AD1-40B3-B764-7B1CF0662ED7}"
mi_media "SIS" setup.exe "Service Information System.msi" "{FB60CA06-8A5C-4866-96ED-C9E40DB0D733}" 2010.1.0.0 ""
mi_media "Service Report" Setup.exe "Service Report.msi" "{6643F670-9051-4A6E-B0B6-19D363E6EFBC}" 10.1.0.0 "{E6FDF73E-D3BF-45C3-9294-BCC2BC15E67C}"
mi_media "TA" setup.exe "Technical Analysis.msi" "{95CF0B25-DF61-4D34-B68E-004FAC24CE0B}" 10.1.0.0 ""
mi_media "CBT" Setup.exe "Component Based Troubleshooting (CBT).msi" "{F8B92A31-A52D-49C2-B228-A793FF6A8FD8}" 10.1.0.0 ""
mi_media "Upload Utility" Setup.exe "DBS Upload Utility.msi" "{9E68A6CA-8ECA-415D-A18B-C93298D35030}" 10.1.0.0 "{CBF44D6F-7B6F-4965-B461-FE3F802DF417}"
mi_media "Data Technician" setup.exe "Data Technician.msi" "{B7326A8A-65FB-4A66-81DF-62B865B30FBA}" 10.1.0.0 ""
mkdir -p "$MI_OUT/Advertisements" "$MI_OUT/EULA"
for a in STW ET SIS SR TA CBT UU DT; do
  printf '{\\rtf1\\ansi %s: product description.\\par}\n' "$a" > "$MI_OUT/Advertisements/${a}_en-US.rtf"
done
for e in STW ET SIS TA CBT; do
  printf '{\\rtf1\\ansi %s licence agreement.\\par}\n' "$e" > "$MI_OUT/EULA/${e}_EULA_en-US.rtf"
done
# Service Report, as installed above (SOFTWARE\Bellatec\Service Report\Directory), is recorded as an installed
# product of the Windows Installer stand-in at the media's version, with its upgrade code registered (uses regval).
printf '{6643F670-9051-4A6E-B0B6-19D363E6EFBC}\t10.1.0.0\tService Report\t{E6FDF73E-D3BF-45C3-9294-BCC2BC15E67C}\t/opt/Bellatec/Service Report\n' \
  > "$MI_OUT/InstalledProducts.txt"
regval 'SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UpgradeCodes\E37FDF6EFB3D3C542949CB2CCB516EC7' 076F34661509E6A40B6B913D366EFECB ""

# --- 018 GetLogs / 019 LogViewer: what the Upload Utility install leaves, and the suite's log folders ---
# (uses $here and regval from stubs/setup.sh). GetLogs finds STWTODBS.exe (015's build) through this key, as the
# master installer 020 reads it; the log folders are the ones the writer parts create on first use.
regval 'SOFTWARE\Bellatec Inc.\SIMS DBS Upload Utility' Location "$here/015_DBSUpload/src/bin/Debug/net48"
for d in "CBT/Log" "TA/log" "STW/STWLaunchpadLog" "Service Report/Log" "SIMS DBS Upload Utility/Logs" Installer; do
  mkdir -p "/usr/share/Bellatec/$d"; chmod a+rwX "/usr/share/Bellatec/$d"
done

# --- 029 SR Integrator service: registered as its installer leaves a Windows service ---
# (HKLM\SYSTEM\CurrentControlSet\Services\SRIntegratorService, ImagePath = the service program), read by the
# service control stand-in stubs/ServiceControl when 008 (for 026/027) or `ServiceControl.exe start` starts it.
# (uses $here and regval from stubs/setup.sh)
regval 'SYSTEM\CurrentControlSet\Services\SRIntegratorService' ImagePath "$here/029_BellatecSRSRIntegratorService/src/bin/Debug/net48/Bellatec.SR.SRIntegratorService.exe"
regval 'SYSTEM\CurrentControlSet\Services\SRIntegratorService' DisplayName SRIntegratorService
regval 'SYSTEM\CurrentControlSet\Services\SRIntegratorService' Start 2 int
