#!/usr/bin/env bash
# ./run.sh test                      构建全部，运行所有测试
# ./run.sh Update                    构建，启动替身服务器（未运行时），运行 Update.exe
# ./run.sh TaoBaoTop <user_id> <nick>  同上，运行 TaoBaoTop.exe
set -e
cd "$(dirname "$0")"
dotnet build Shop.slnx -nologo -v q
if [ "$1" = test ]; then
    exec mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" tests/bin/Debug/net48/Tests.dll
fi
if ! (exec 3<>/dev/tcp/127.0.0.1/8000) 2>/dev/null; then
    nohup mono stubs/TopServer/bin/Debug/net48/TopServer.exe stubs/site > "${TMPDIR:-/tmp}/TopServer.log" 2>&1 &
    sleep 1
fi
program=$(ls -d [0-9][0-9][0-9]_*/src/bin/Debug/net48/"$1".exe)
shift
http_proxy=http://127.0.0.1:8000 LANG=zh_CN.UTF-8 exec mono "$program" "$@"
