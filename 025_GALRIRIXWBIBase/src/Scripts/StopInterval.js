// Stops the page's timer whose id the controller kept (JsCallbleSaveIntervalID).
function process(id) { if (id) window.clearInterval(id); }
