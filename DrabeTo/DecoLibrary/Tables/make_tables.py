#!/usr/bin/env python3
# Writes USN.csv, the one table file shipped with DecoLibrary (see README, "DecoLibrary tables").
# The rows come from the plain rule below, not from a published table: they exist so that the
# program's planning mechanics work end to end. They are not fit for real diving.
#   air (79 % N2), 33 fsw to one atmosphere, surface N2 tension 0.79 x 33 fsw
#   compartments with half-times 5, 10, 20, 40, 80, 120 min, the whole bottom time at depth
#   a compartment may hold 52 x (1 + 5/h) + (1 + 4/h) x d fsw at gauge depth d
#   stops every 10 fsw, whole minutes; group letter = ceil(excess of the 120 min compartment / 2 fsw)
import math

HT = [5, 10, 20, 40, 80, 120]
N2, ATM, STEP, WIDTH = 0.79, 33.0, 10, 2.0
SURF = N2 * ATM

def allowed(h, d): return 52 * (1 + 5 / h) + (1 + 4 / h) * d
def load(p, d, t): return [pi + (N2 * (d + ATM) - pi) * (1 - 2 ** (-t / h)) for pi, h in zip(p, HT)]
def ok(p, d): return all(pi <= allowed(h, d) for pi, h in zip(p, HT))
def group(p): return chr(ord('A') + min(25, max(0, math.ceil((p[-1] - SURF) / WIDTH - 1e-9) - 1)))

def schedule(depth, bt):
    p = load([SURF] * 6, depth, bt)
    stops, stop = [], STEP * math.ceil(max(0, max((pi - allowed(h, 0)) / (1 + 4 / h) for pi, h in zip(p, HT))) / STEP)
    while stop > 0:
        m = 0
        while not ok(p, stop - STEP):
            p, m = load(p, stop, 1), m + 1
        if m: stops.append((stop, m))
        stop -= STEP
    return stops, group(p)

def ndl(depth):
    t = 0
    while t < 360 and not schedule(depth, t + 1)[0]: t += 1
    return t

TIMES = [5, 10, 15, 20, 25, 30, 40, 50, 60, 70, 80, 90, 100, 120, 150, 180, 240, 300, 360]
out = ["# DecoLibrary table file: see make_tables.py and README. Not for real diving.",
       "family,FSW,60,30", "table,Air,0"]
depths = list(range(30, 200, 10))
for d in depths:
    n, top = ndl(d), "A"
    for t in sorted(set([x for x in TIMES if x <= 360] + ([n] if 0 < n < 360 else []))):
        stops, g = schedule(d, t)
        if sum(m for _, m in stops) > 180: break
        top = g = max(top, g)  # a longer bottom time never gives a lower group
        out.append("row,Air,%d,%d,%s,%s" % (d, t, g, " ".join("%d/%d" % s for s in stops)))
for gi in range(26):
    g, e = chr(ord('A') + gi), WIDTH * (gi + 1)
    # minutes after which the group has fallen to each lower group, then to no group (excess <= 1 fsw)
    out.append("interval,%s,%s" % (g, ",".join(str(math.ceil(120 * math.log2(e / (WIDTH * k))))
                                              for k in range(gi, 0, -1)) + ("," if gi else "") + str(math.ceil(120 * math.log2(e)))))
for d in depths:
    rnt = []
    for gi in range(26):
        f = WIDTH * (gi + 1) / (N2 * (d + ATM) - SURF)
        rnt.append(str(math.ceil(-120 * math.log2(1 - f))) if f < 1 else "-")
    out.append("residual,%d,%s" % (d, ",".join(rnt)))
open(__file__.replace("make_tables.py", "USN.csv"), "w").write("\n".join(out) + "\n")
