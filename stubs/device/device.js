// Stand-in for the Modbus device (slave id 1), not the device itself: it serves only the holding
// and input registers that its command line gives, over Modbus TCP and/or Modbus RTU; the npm
// package modbus-serial does the protocol work. Holding registers keep what is written; any other
// address answers exception 02 (illegal data address).
// node device.js [--tcp PORT] [--rtu PATH] [--holding START:V,V,...] [--input START:V,V,...]
const ModbusRTU = require("modbus-serial");

const args = {};
for (let i = 2; i < process.argv.length; i += 2) args[process.argv[i].replace(/^--/, "")] = process.argv[i + 1];

function table(spec) {
    const [start, values] = (spec || "0:").split(":");
    return { start: Number(start), values: values ? values.split(",").map(Number) : [] };
}
const holding = table(args.holding);
const input = table(args.input);

function index(registers, address) {
    const i = address - registers.start;
    if (i < 0 || i >= registers.values.length) throw { modbusErrorCode: 0x02, msg: "Illegal data address" };
    return i;
}

const vector = {
    getHoldingRegister: (address) => holding.values[index(holding, address)],
    getInputRegister: (address) => input.values[index(input, address)],
    setRegister: (address, value) => { holding.values[index(holding, address)] = value; },
};

function ready(server, where) {
    server.on("initialized", () => console.log(`device stand-in ready on ${where}`));
}
if (args.tcp) ready(new ModbusRTU.ServerTCP(vector, { host: "127.0.0.1", port: Number(args.tcp), unitID: 1 }), `tcp ${args.tcp}`);
if (args.rtu) ready(new ModbusRTU.ServerSerial(vector, { path: args.rtu, baudRate: 115200, unitID: 1 }), `rtu ${args.rtu}`);
