#!/usr/bin/env python3
"""Stand-in for a GSM modem, a device that is not here. It plays the modem on one end of a pty
pair (Debian's socat), answering the AT commands the SMS source sends in PDU mode: AT, ATE0,
AT+CMGF, AT+CNMI, AT+COPS?, AT+CSQ, AT+CMGL and AT+CMGD. It holds the SMS given at its start as
SMS-DELIVER PDUs (7-bit, or UCS-2 when the text needs it; a long text in parts with a
concatenation header), and each line "NUMBER TEXT" read from its standard input arrives as a new
SMS, announced with +CMTI when the source asked for it.

    socat pty,raw,echo=0,link=/dev/ttyUSB5 pty,raw,echo=0,link=/tmp/modem &
    python3 modem.py --port /tmp/modem --sms +393331234567 "Hello" --sms 3471112223 "Ciao"
"""
import argparse
import datetime
import os
import sys
import threading

BASIC = ("@£$¥èéùìòÇ\nØø\rÅåΔ_ΦΓΛΩΠΨΣΘΞ\x1bÆæßÉ !\"#¤%&'()*+,-./0123456789:;<=>?"
         "¡ABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÑÜ§¿abcdefghijklmnopqrstuvwxyzäöñüà")
EXTENSION = {"\f": 0x0A, "^": 0x14, "{": 0x28, "}": 0x29, "\\": 0x2F, "[": 0x3C, "~": 0x3D, "]": 0x3E, "|": 0x40, "€": 0x65}


def septets(text):
    """The text in the GSM 7-bit alphabet, or None when a character is not in it."""
    out = []
    for ch in text:
        if ch in EXTENSION:
            out += [0x1B, EXTENSION[ch]]
        elif ch in BASIC and ch != "\x1b":
            out.append(BASIC.index(ch))
        else:
            return None
    return out


def pack(values, fill_bits=0):
    """Packs septets least significant bits first, after fill_bits zero bits."""
    bits, count, out = 0, fill_bits, bytearray()
    for v in values:
        bits |= v << count
        count += 7
        while count >= 8:
            out.append(bits & 0xFF)
            bits >>= 8
            count -= 8
    if count:
        out.append(bits & 0xFF)
    return bytes(out)


def address(number):
    digits = number.lstrip("+")
    semi = digits + ("F" if len(digits) % 2 else "")
    swapped = "".join(semi[i + 1] + semi[i] for i in range(0, len(semi), 2))
    return "%02X%02X" % (len(digits), 0x91 if number.startswith("+") else 0x81) + swapped


def timestamp(now):
    quarters = int(now.utcoffset().total_seconds() // 900)
    fields = [now.year % 100, now.month, now.day, now.hour, now.minute, now.second]
    text = "".join("%d%d" % (f % 10, f // 10) for f in fields)
    zone = abs(quarters)
    return text + "%d%X" % (zone % 10, (zone // 10) | (8 if quarters < 0 else 0))


REFERENCE = [0]


def deliver_pdus(number, text):
    """The SMS-DELIVER PDUs, the service centre's address empty, that carry the text."""
    now = datetime.datetime.now().astimezone()
    seven = septets(text)
    if seven is not None:
        chunks = [seven] if len(seven) <= 160 else [seven[i:i + 153] for i in range(0, len(seven), 153)]
    else:
        chunks = [text] if len(text) <= 70 else [text[i:i + 67] for i in range(0, len(text), 67)]
    REFERENCE[0] = (REFERENCE[0] + 1) % 256
    pdus = []
    for part, chunk in enumerate(chunks, 1):
        header = bytes([5, 0, 3, REFERENCE[0], len(chunks), part]) if len(chunks) > 1 else b""
        if seven is not None:
            data = header + pack(chunk, 1 if header else 0)
            length = len(chunk) + (7 if header else 0)
            dcs = 0x00
        else:
            data = header + chunk.encode("utf-16-be")
            length = len(data)
            dcs = 0x08
        first = 0x04 | (0x40 if header else 0)
        pdus.append("00%02X" % first + address(number) + "00%02X" % dcs + timestamp(now) + "%02X" % length + data.hex().upper())
    return pdus


class Modem:
    def __init__(self, port, operator, signal):
        self.fd = os.open(port, os.O_RDWR | os.O_NOCTTY)
        self.operator, self.signal = operator, signal
        self.echo, self.notify = True, False
        self.stored = {}  # index -> [status, pdu]
        self.lock = threading.Lock()

    def receive(self, number, text):
        with self.lock:
            for pdu in deliver_pdus(number, text):
                index = next(i for i in range(1, 1000) if i not in self.stored)
                self.stored[index] = [0, pdu]
                if self.notify:
                    self.write('+CMTI: "SM",%d' % index)

    def write(self, line):
        os.write(self.fd, ("\r\n" + line + "\r\n").encode("ascii"))

    def answer(self, command):
        upper = command.upper()
        if upper == "ATE0":
            self.echo = False
        elif upper in ("AT", "ATE1", "AT+CMGF=0") or upper.startswith("AT+CNMI="):
            self.echo = self.echo or upper == "ATE1"
            self.notify = self.notify or upper.startswith("AT+CNMI=2,1")
        elif upper == "AT+COPS?":
            self.write('+COPS: 0,0,"%s",2' % self.operator)
        elif upper == "AT+CSQ":
            self.write("+CSQ: %d,99" % self.signal)
        elif upper.startswith("AT+CMGL="):
            wanted = int(upper[8:] or 4)
            for index in sorted(self.stored):
                status, pdu = self.stored[index]
                if wanted in (status, 4):
                    self.write("+CMGL: %d,%d,,%d\r\n%s" % (index, status, len(pdu) // 2 - 1, pdu))
                    if status == 0:
                        self.stored[index][0] = 1
        elif upper.startswith("AT+CMGD="):
            if self.stored.pop(int(upper[8:].split(",")[0]), None) is None:
                return self.write("+CMS ERROR: 321")
        else:
            return self.write("ERROR")
        self.write("OK")

    def serve(self):
        buffer = b""
        while True:
            data = os.read(self.fd, 1024)
            if not data:
                return
            buffer += data
            while b"\r" in buffer:
                line, buffer = buffer.split(b"\r", 1)
                command = line.decode("ascii", "replace").strip()
                if not command:
                    continue
                with self.lock:
                    if self.echo:
                        os.write(self.fd, line + b"\r")
                    self.answer(command)


def main():
    parser = argparse.ArgumentParser(description="A GSM modem stand-in on a pty.")
    parser.add_argument("--port", required=True, help="the modem's end of the pty pair")
    parser.add_argument("--operator", default="Stand-in GSM")
    parser.add_argument("--signal", type=int, default=20, help="0 to 31, or 99 for unknown")
    parser.add_argument("--sms", nargs=2, action="append", default=[], metavar=("NUMBER", "TEXT"))
    args = parser.parse_args()
    modem = Modem(args.port, args.operator, args.signal)
    for number, text in args.sms:
        modem.receive(number, text)

    def read_input():
        for line in sys.stdin:
            if line.strip():
                number, _, text = line.strip().partition(" ")
                modem.receive(number, text)
    threading.Thread(target=read_input, daemon=True).start()
    print("modem ready on", args.port, flush=True)
    modem.serve()


if __name__ == "__main__":
    main()
