#!/usr/bin/env python3
"""Stands in for the OpenWeatherMap service, which is online and can't be had here.

Answers the JSON API the OpenWeatherMap client stand-in asks, on 127.0.0.1, from the weather data
it reads (weather.json: per city id, temperatures in kelvin, pressure, humidity, the weather's
icon and its description per language, and daily forecasts):
  /data/2.5/group?id=ID,ID,...   current weather of the cities known
  /data/2.5/forecast?id=ID       forecast of one city (also /data/2.5/forecast/daily)
with units=metric (Celsius), units=imperial (Fahrenheit) or none (kelvin), lang=<code> (English
where the data has no description in that language) and cnt=<periods>.

    python3 server.py [--port 8099] [--data weather.json]
"""
import argparse
import json
import os
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlparse


def temperature(kelvin, units):
    if units == "metric":
        return round(kelvin - 273.15, 2)
    if units == "imperial":
        return round((kelvin - 273.15) * 9 / 5 + 32, 2)
    return kelvin


def weather(data, lang):
    return [{"main": data["en"], "description": data.get(lang, data["en"]), "icon": data["icon"]}]


def current(city_id, city, units, lang):
    return {"id": int(city_id), "name": city["name"], "dt": city["dt"], "sys": {"country": city["country"]},
            "weather": weather(city["weather"], lang),
            "main": {"temp": temperature(city["temp"], units), "temp_min": temperature(city["temp_min"], units),
                     "temp_max": temperature(city["temp_max"], units), "pressure": city["pressure"], "humidity": city["humidity"]}}


def forecast(city_id, city, units, lang, count, daily):
    days = city["forecast"][:count] if count else city["forecast"]
    periods = []
    for i, day in enumerate(days):
        dt = city["dt"] + (i + 1) * (86400 if daily else 10800)
        if daily:
            periods.append({"dt": dt, "temp": {"day": temperature(day["temp"], units), "min": temperature(day["temp_min"], units),
                                               "max": temperature(day["temp_max"], units)}, "weather": weather(day["weather"], lang)})
        else:
            periods.append({"dt": dt, "main": {"temp": temperature(day["temp"], units)}, "weather": weather(day["weather"], lang)})
    return {"city": {"id": int(city_id), "name": city["name"], "country": city["country"]}, "cnt": len(periods), "list": periods}


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        url = urlparse(self.path)
        query = {k: v[0] for k, v in parse_qs(url.query).items()}
        units, lang = query.get("units", ""), query.get("lang", "en")
        ids = [i for i in query.get("id", "").split(",") if i]
        if url.path == "/data/2.5/group":
            found = [current(i, self.server.cities[i], units, lang) for i in ids if i in self.server.cities]
            self.answer(200, {"cnt": len(found), "list": found})
        elif url.path in ("/data/2.5/forecast", "/data/2.5/forecast/daily") and len(ids) == 1 and ids[0] in self.server.cities:
            count = int(query["cnt"]) if "cnt" in query else None
            self.answer(200, forecast(ids[0], self.server.cities[ids[0]], units, lang, count, url.path.endswith("daily")))
        elif url.path.startswith("/data/2.5/forecast"):
            self.answer(404, {"cod": "404", "message": "city not found"})
        else:
            self.answer(404, {"cod": "404", "message": "Internal error"})

    def answer(self, status, body):
        data = json.dumps(body).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "application/json; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def log_message(self, format, *args):
        pass


def main():
    parser = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    parser.add_argument("--port", type=int, default=8099)
    parser.add_argument("--data", default=os.path.join(os.path.dirname(os.path.abspath(__file__)), "weather.json"))
    args = parser.parse_args()
    server = ThreadingHTTPServer(("127.0.0.1", args.port), Handler)
    with open(args.data, encoding="utf-8") as data:
        server.cities = json.load(data)
    server.serve_forever()


if __name__ == "__main__":
    main()
