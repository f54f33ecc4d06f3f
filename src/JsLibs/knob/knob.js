// The progress knob (JsLibs/knob/jquery.knob.js, from the npm registry): the process page writes its
// set-up (colours, value, animation) inline, so nothing more is needed here.
