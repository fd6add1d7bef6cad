// Stand-in for EPANET's command-line solver: epanet2d <input.inp> <report.rpt> [<output.bin>].
// The network is solved by the EPANET engine of the npm package epanet-js (WebAssembly); the report and
// the binary output file are the engine's own. Exit code 0 when the engine ran, 1 on an error.
const fs = require("fs");
const path = require("path");
const { Project, Workspace } = require("epanet-js");

(async () => {
  const [inp, rpt, out] = process.argv.slice(2);
  if (!inp || !rpt) {
    console.log("Usage: epanet2d <input file> <report file> [<output file>]");
    process.exit(1);
  }
  const ws = new Workspace();
  await ws.loadModule();
  const name = path.basename(inp);
  ws.writeFile(name, fs.readFileSync(inp));
  console.log("... Running EPANET on " + inp);
  let error = null;
  try {
    new Project(ws).runProject(name, "report.rpt", out ? "output.bin" : "");
  } catch (e) {
    error = e;
  }
  let report = "";
  try { report = ws.readFile("report.rpt"); } catch (e) { /* the engine wrote no report */ }
  fs.writeFileSync(rpt, report);
  // A [REPORT] FILE line sends the engine's report to that file, named relative to the working directory.
  const file = /^\s*\[REPORT\][^\[]*?^\s*FILE\s+(\S+)/im.exec(fs.readFileSync(inp, "latin1"));
  // Where it names the report file itself, the results follow the run's lines in that one file.
  if (file) {
    try {
      const same = path.resolve(file[1]) === path.resolve(rpt);
      (same ? fs.appendFileSync : fs.writeFileSync)(file[1], ws.readFile(file[1]));
    } catch (e) { /* not written */ }
  }
  if (out && !error) fs.writeFileSync(out, ws.readFile("output.bin", "binary"));
  if (error) {
    console.log("EPANET completed with errors: " + error.message);
    process.exit(1);
  }
  console.log(/WARNING/.test(report) ? "EPANET completed. There are warnings." : "EPANET completed.");
})();
