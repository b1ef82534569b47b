#!/usr/bin/env python3
"""Stand-in for the target board's serial bootloader, which these machines lack.

Usage: bootloader.py PORT_PATH BOARD_ID RECEIVED_DIR

Opens a pseudo-terminal in raw mode, links its far end at PORT_PATH (for example
/dev/ttyUSB0, so that Mono lists it as a serial port) and answers the bootloader's
commands, printing one line for each: "*Z" reset, "v" version and ID, byte 7F the
unlock (answered with F7), "1" the YModem upload (answered with a menu of over 255
bytes, then received by `rb -y` from lrzsz into RECEIVED_DIR), "3" run, "4" WP erase,
"5" erase. Text goes out at the pace of a 9600 baud line.
"""
import os
import subprocess
import sys
import time
import tty

port_path, board_id, received_dir = sys.argv[1:4]
master, slave = os.openpty()
tty.setraw(slave)  # the slave stays open here too, so the far end may close and reopen
if os.path.lexists(port_path):
    os.unlink(port_path)
os.symlink(os.ttyname(slave), port_path)


def log(text):
    print(text, flush=True)


def send(text):
    """Writes one byte at a time at 9600 baud 8N1 (10 bits, about 1.04 ms a byte), as a UART does."""
    due = time.monotonic()
    for byte in text.encode("ascii"):
        os.write(master, bytes([byte]))
        due += 10 / 9600
        time.sleep(max(0, due - time.monotonic()))


COMMANDS = {b"3": "run", b"4": "wp erase", b"5": "erase"}
MENU = ("\r\n==================== Bootloader stand-in ====================\r\n"
        "  Download a file to the Flash with YModem ------------- 1\r\n"
        "  Run the application ---------------------------------- 3\r\n"
        "  Erase the write-protected pages ---------------------- 4\r\n"
        "  Erase the Flash -------------------------------------- 5\r\n"
        "Waiting for the file to be sent ...\r\n")
previous = b""
while True:
    byte = os.read(master, 1)
    if previous == b"*" and byte == b"Z":
        log("reset")
    elif byte == b"v":
        log("id")
        send("Bootloader stand-in 1.0\r\nID : " + board_id + "\r\n")
    elif byte == b"\x7f":
        log("unlock")
        os.write(master, b"\xf7")
    elif byte == b"1":
        log("upload")
        send(MENU)
        result = subprocess.run(["rb", "-y"], stdin=master, stdout=master,
                                stderr=subprocess.DEVNULL, cwd=received_dir)
        log("upload ended %d" % result.returncode)
    elif byte in COMMANDS:
        log(COMMANDS[byte])
    previous = byte
