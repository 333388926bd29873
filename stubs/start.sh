#!/usr/bin/env bash
# Starts the TWS stand-in on its shipped market file, the program (under Xvfb when there is no
# desktop) and the charting-program stand-in in the foreground. Build first: dotnet build IBDataFeed.slnx
# Optional: PORT (the TWS stand-in's port, default 7496; the program reads it from its Socket setting).
set -u
top=$(cd "$(dirname "$0")/.." && pwd)
export MONO_IOMAP=all
port=${PORT:-7496}
(cd "$top/stubs/TwsStandIn/bin/Debug/net48" && exec mono TwsStandIn.exe "$port" market.txt > "${TMPDIR:-/tmp}/TwsStandIn.log" 2>&1) &
tws=$!
sleep 1
cd "$top/src/bin/Debug/net48"
# Under Mono a start now and then fails to open the display right after the single-instance check
# and ends at once: it is made again.
for try in 1 2 3; do
  if [ -n "${DISPLAY:-}" ]; then mono IB_Data_Feed.exe & else xvfb-run -a mono IB_Data_Feed.exe & fi
  feed=$!
  sleep 5
  kill -0 $feed 2>/dev/null && break
done
cd "$top/stubs/ChartStandIn/bin/Debug/net48"
mono ChartStandIn.exe "$@"
echo "chart stand-in ended; the feed ends itself about 20 s later"
wait $feed
kill $tws 2>/dev/null
