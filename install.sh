#!/bin/sh
# Builds the parts and lays them out as an installer would, under the folders the programs
# compute under Mono (Program Files is "" there): bin/ gets the programs, SetFiles/ the settings
# that ship with the code, and the work folders the programs write to are made.
set -e
cd "$(dirname "$0")"
dotnet build Dorvitia.sln -c Release
for root in "/Dorvitia Stream/ZenneNor" "/Dorvitia Stream/Dorvitia Stream Integration" "/DorvaDex/DorvaDex Integration"; do
  for d in bin SetFiles Log InputFiles Batch/BatchDetail Batch/BatchDB Batch/BatchTB DataType/DatasetType DataType/TableType; do
    mkdir -p "$root/$d"
  done
  for p in FS_CreateBatchTB DorvaDex SolmeVio_DB FS_Email SolmeVio_DB_TB ZenneNor SolmeVio FS_FilesList; do
    p="$p/bin/Release/net48"
    cp -f "$p"/*.exe "$root/bin/"
    cp -f "$p"/*.dll "$p"/*.exe.config "$root/bin/" 2>/dev/null || true
  done
  cp -rf SetFiles/. "$root/SetFiles/"
done
# ZenneNor is where these settings are edited: in the root of the program that reads each one, the file (or the
# TableType folder) is a link to ZenneNor's. A TableType folder of an earlier install hands its files on to ZenneNor's;
# a re-install keeps what ZenneNor's holds.
zn="/Dorvitia Stream/ZenneNor"
int="/Dorvitia Stream/Dorvitia Stream Integration"
for f in "$int/SetFiles/FSI_Connection.xml" "$int/SetFiles/ListOfValues.xml" "$int/SetFiles/HtmlPages.xml" \
         "/DorvaDex/DorvaDex Integration/SetFiles/BatchList.xml"; do
  ln -sf "$zn/SetFiles/${f##*/}" "$f"
done
if [ ! -L "$int/DataType/TableType" ]; then
  cp -rn "$int/DataType/TableType/." "$zn/DataType/TableType/"
  rm -rf "$int/DataType/TableType"
fi
ln -sfn "$zn/DataType/TableType" "$int/DataType/TableType"
# The folders ZenneNor's exports write to.
for d in XMLOutput/XSLT HTMLOutput Dataset PDF ExcelOutput Word; do
  mkdir -p "/Dorvitia Stream/ZenneNor/$d"
done
# The conversion records database that SetFiles/FSI_Connection.xml names (tables of SetFiles/FSI_Database.sql),
# made once: a later install keeps its rows.
db="$int/SetFiles/FSI_Records.db"
[ -f "$db" ] || isql -b -k "Driver=SQLite3;Database=$db" < SetFiles/FSI_Database.sql > /dev/null
