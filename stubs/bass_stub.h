/* What the stand-in for bass.dll shares with the stand-ins for bass_fx.dll and bassenc.dll:
   one handle space, and the channels it decoded. */
struct stub_chan { int rate, chans; long frames; short *data; };

int stub_handle_new(void);
const struct stub_chan *stub_chan_get(int handle);
