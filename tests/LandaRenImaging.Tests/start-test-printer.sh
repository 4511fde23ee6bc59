#!/bin/sh
# Printer queue for TiffPrinterTests (needs Debian's cups). Under Mono, System.Drawing printing takes the page
# size from a CUPS queue; the test's print controller draws the pages on bitmaps, so nothing reaches the device.
lpstat -r 2>/dev/null | grep -q "is running" || cupsd
for i in 1 2 3 4 5 6 7 8 9 10; do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 1; done
lpadmin -p TestPrinter -E -v socket://127.0.0.1:9100 -m drv:///sample.drv/generic.ppd 2>/dev/null
lpstat -p TestPrinter
