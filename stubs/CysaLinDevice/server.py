#!/usr/bin/env python3
"""Stand-in for a CysaLin device and its firmware server, which are not here. On 127.0.0.1 it
answers the device's HTTP JSON API the CysaLin plugin calls (GET /api/v1/getstatus, and the
firmware update packets POSTed to /api/v1/system/updateFirmware: start, 1 KiB chunks checked by
their CRC-8 and size, end checked against the whole image), and serves the firmware server's
files: CysaLin/Ver-CysaLin.txt ("name>version>yyyyMMdd HHmm") and CysaLin/CysaLin.zip, a zip made
at the start with Info-ZIP's zip and the archive password given. After the end packet the device
reboots and then reports the new version.

    python3 server.py --port 8095 --password '<archive-password>'
then the device is 127.0.0.1:8095 and the firmware server http://127.0.0.1:8095/
"""
import argparse
import datetime
import json
import os
import shutil
import subprocess
import tempfile
import threading
import time
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer


def crc8(data):
    crc = 0
    for b in data:
        crc ^= b
        for _ in range(8):
            crc = ((crc << 1) ^ 0x07) & 0xFF if crc & 0x80 else (crc << 1) & 0xFF
    return crc


class Device:
    def __init__(self, args):
        self.version, self.args, self.update = args.version, args, None
        self.lock = threading.Lock()
        folder = tempfile.mkdtemp()
        files = {"CysaLin.bin": os.urandom(args.size), "version.json": json.dumps({"Name": "CysaLin", "Version": args.firmware}).encode()}
        if args.esptool:
            for name in ("bootloader.bin", "partition-table.bin", "ota_data_initial.bin", "storage.bin"):
                files[name] = os.urandom(4096)
        for name, data in files.items():
            with open(os.path.join(folder, name), "wb") as f:
                f.write(data)
        names = list(files)
        if args.esptool:
            shutil.copy(args.esptool, os.path.join(folder, "esptool.exe"))
            os.chmod(os.path.join(folder, "esptool.exe"), 0o755)
            names.append("esptool.exe")
        subprocess.run(["zip", "-q", "-j", "-P", args.password, os.path.join(folder, "CysaLin.zip")] + [os.path.join(folder, n) for n in names], check=True)
        with open(os.path.join(folder, "CysaLin.zip"), "rb") as f:
            self.zip = f.read()
        self.released = datetime.datetime.now().strftime("%Y%m%d %H%M")
        shutil.rmtree(folder)

    def packet(self, p):
        """The answer {ret, msg, pyl} to an update packet."""
        kind = p.get("type")
        if kind == 1:
            self.update = {"packets": p["packets"], "size": p["size"], "crc": p["crc"], "chunks": {},
                           "version": "%d.%d.%d" % (p["versionMajor"], p["versionMinor"], p["versionRevision"])}
            return 0, "START OK"
        if self.update is None:
            return 1, "NO UPDATE STARTED"
        if kind == 2:
            data = bytearray(bytes.fromhex(p["data"]))
            if p["idx"] == self.args.corrupt_chunk and data:
                data[0] ^= 0xFF  # a transmission error on this chunk
            if p["len"] != len(p["data"]) or crc8(data) != p["crc"] or not 0 <= p["idx"] < self.update["packets"]:
                return 1, "CHUNK %d CRC FAIL" % p["idx"]
            self.update["chunks"][p["idx"]] = bytes(data)
            return 0, "CHUNK %d OK" % p["idx"]
        if kind == 3:
            u, self.update = self.update, None
            image = b"".join(u["chunks"].get(i, b"") for i in range(u["packets"]))
            if len(u["chunks"]) != u["packets"] or len(image) != u["size"] or crc8(image) != u["crc"]:
                return 1, "IMAGE FAIL"
            threading.Timer(self.args.reboot, lambda: setattr(self, "version", u["version"])).start()
            return 0, "END OK, REBOOTING"
        return 1, "UNKNOWN PACKET"


class Handler(BaseHTTPRequestHandler):
    def answer(self, status, data, kind="application/json"):
        if not isinstance(data, bytes):
            data = json.dumps(data).encode()
        self.send_response(status)
        self.send_header("Content-Type", kind)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def do_GET(self):
        device, path = self.server.device, "/" + "/".join(p for p in self.path.split("?")[0].split("/") if p)
        if path == "/api/v1/getstatus":
            return self.answer(200, {"machinename": "CysaLin", "version": device.version, "mode": 0, "maincolor": {"r": 255, "g": 128, "b": 0}})
        if path == "/CysaLin/CysaLin.zip":
            return self.answer(200, device.zip, "application/zip")
        if path == "/CysaLin/Ver-CysaLin.txt":
            return self.answer(200, ("CysaLin.zip>%s>%s" % (device.args.firmware, device.released)).encode(), "text/plain")
        self.answer(404, {"ret": 1, "msg": "NOT FOUND"})

    def do_POST(self):
        if self.path != "/api/v1/system/updateFirmware":
            return self.answer(404, {"ret": 1, "msg": "NOT FOUND"})
        packet = json.loads(self.rfile.read(int(self.headers.get("Content-Length", 0))))
        with self.server.device.lock:
            ret, msg = self.server.device.packet(packet)
        self.answer(200, {"ret": ret, "msg": msg, "pyl": None})

    def log_message(self, *args):
        pass


def main():
    parser = argparse.ArgumentParser(description="CysaLin device and firmware server stand-in.")
    parser.add_argument("--port", type=int, required=True)
    parser.add_argument("--password", required=True, help="the firmware zip's archive password")
    parser.add_argument("--version", default="1.0.0", help="the device's firmware version at the start")
    parser.add_argument("--firmware", default="1.1.0", help="the version of the firmware served")
    parser.add_argument("--size", type=int, default=5000, help="the size of CysaLin.bin")
    parser.add_argument("--reboot", type=float, default=1.0, help="seconds the device takes to reboot")
    parser.add_argument("--corrupt-chunk", type=int, default=-1, help="this chunk arrives damaged every time")
    parser.add_argument("--esptool", help="the flashing tool stand-in packed as esptool.exe, for the serial plugin")
    args = parser.parse_args()
    server = ThreadingHTTPServer(("127.0.0.1", args.port), Handler)
    server.device = Device(args)
    print("device and firmware server on 127.0.0.1:%d" % args.port, flush=True)
    server.serve_forever()


if __name__ == "__main__":
    main()
