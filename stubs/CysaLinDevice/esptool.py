#!/usr/bin/env python3
"""Stand-in for Espressif's esptool, a flashing tool that is not here, for a board that is not
here either. It takes the arguments the CysaLin serial plugin gives (--chip, -p PORT, write_flash
with address and file pairs), opens the serial port (one end of a socat pty pair), reads each file
and reports, as the tool does, what it writes where; a missing port or file is a fatal error."""
import argparse
import hashlib
import os
import sys


def main():
    parser = argparse.ArgumentParser(prog="esptool.py")
    parser.add_argument("--chip", default="auto")
    parser.add_argument("-p", "--port", required=True)
    parser.add_argument("--before", default="default_reset")
    parser.add_argument("--after", default="hard_reset")
    parser.add_argument("command", choices=["write_flash"])
    parser.add_argument("--flash_mode", default="keep")
    parser.add_argument("--flash_freq", default="keep")
    parser.add_argument("--flash_size", default="keep")
    parser.add_argument("pairs", nargs="+")
    args = parser.parse_args()
    print("esptool.py v4.7.0 (stand-in)")
    print("Serial port %s" % args.port)
    try:
        port = os.open(args.port, os.O_RDWR | os.O_NOCTTY)
    except OSError as e:
        print("A fatal error occurred: Could not open %s, the port doesn't exist (%s)" % (args.port, e.strerror))
        return 2
    print("Connecting....")
    print("Chip is %s" % args.chip.upper())
    print("Configuring flash size...")
    for address, name in zip(args.pairs[0::2], args.pairs[1::2]):
        if not os.path.isfile(name):
            print("A fatal error occurred: No such file or directory: '%s'" % name)
            return 2
        with open(name, "rb") as f:
            data = f.read()
        os.write(port, b"\xc0" + address.encode() + b"\xc0")
        print("Writing at %s... (100 %%)" % address)
        print("Wrote %d bytes at %s." % (len(data), address))
        print("Hash of data verified. (%s)" % hashlib.md5(data).hexdigest())
    print("Leaving...")
    print("Hard resetting via RTS pin...")
    os.close(port)
    return 0


if __name__ == "__main__":
    sys.exit(main())
