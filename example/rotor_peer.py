#!/usr/bin/env python3
"""Plays an antenna rotor at the far end of a pty for `Example rotor` (README: rotor).

    rotor_peer.py MODEL DEVICE [START_HEADING [DEGREES_PER_SECOND]]

DEVICE is the peer end of a socat pty pair. The rotor turns toward its target at the given
speed (default 30) and answers each model's commands in the form 010's classes read them;
every command and reply is printed.
"""
import os, select, sys, termios, time, tty

model, device = sys.argv[1], sys.argv[2]
heading = float(sys.argv[3]) if len(sys.argv) > 3 else 0.0
speed = float(sys.argv[4]) if len(sys.argv) > 4 else 30.0
target, pending, direction = None, None, 0    # direction: FT5000's +1 CW, -1 CCW
fd = os.open(device, os.O_RDWR | os.O_NOCTTY)
tty.setraw(fd, termios.TCSANOW)
term = b"\r" if model.startswith("M2_2800") else b";"
buf = b""


def log(s):
    print("%s peer %s" % (time.strftime("%H:%M:%S"), s), flush=True)


def reply(s):
    log("-> %r (heading %.0f)" % (s, heading))
    os.write(fd, s.encode("latin-1"))


def command(c):
    global target, pending, direction
    log("<- %r" % (c + term.decode()))
    if model in ("RotorEZ", "HyGain_DCU1", "EasyRotor"):
        if c.startswith("AP1"):
            pending = float(c[3:])
        elif c == "AM1":
            target = pending
        elif c == "":
            target = None
        elif c == "AI1":
            # HyGain_DCU1 reads three characters up to ';', EasyRotor four, the first skipped
            reply("%03d;" % round(heading) if model == "HyGain_DCU1" else ";%03d" % round(heading))
    elif model.startswith("M2_2800"):
        if c == "S":
            target = None
            reply("A=%d 0\n" % round(heading))
        elif c == "A":
            target = None                     # deceleration to a stop, no reply
        elif c.startswith("A"):
            target = float(c[1:])
            reply("A=%d %d\n" % (round(heading), round(target - heading)))
    elif model == "FT5000":
        if c == "RO":
            # nine characters before ';', the heading in characters 3-5
            reply("RO%04d000;" % round(heading))
        elif c in ("RO0", "RO1", "RO2"):
            direction = {"RO0": 0, "RO1": -1, "RO2": 1}[c]


log("%s on %s, heading %.0f, %.0f deg/s" % (model, device, heading, speed))
last = time.time()
while True:
    r, _, _ = select.select([fd], [], [], 0.1)
    now = time.time()
    step, last = speed * (now - last), now
    if target is not None:
        d = target - heading
        heading = target if abs(d) <= step else heading + step * (1 if d > 0 else -1)
    elif direction:
        heading = (heading + direction * step) % 360
    if r:
        data = os.read(fd, 256)
        if not data:
            break
        buf += data
        while term in buf:
            c, buf = buf.split(term, 1)
            command(c.decode("latin-1"))
