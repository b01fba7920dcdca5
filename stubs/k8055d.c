/* Stand-in for the board maker's driver k8055d.dll and the four boards behind it (a device that
   can't be had here); built as libk8055d.so, which Mono loads for Lib "k8055d.dll".
   The boards are files in the folder that K8055_BOARDS names (the current folder when unset):
   board N is plugged in while cardN.in exists. cardN.in holds one line of five whole numbers:
   the digital inputs 1 to 5 as bits 0 to 4, analog inputs 1 and 2, and the pulses counted so far
   on inputs 1 and 2. Each change of an output rewrites cardN.out as one line of five numbers:
   the digital outputs as a byte, analog outputs 1 and 2, debounce times 1 and 2. */
#include <stdio.h>
#include <stdlib.h>

#define CARDS 4

typedef struct {
   int open, digital, analog[2], debounce[2], counterBase[2];
} board;

static board boards[CARDS];
static int current = -1;

static void boardPath(int card, const char *suffix, char *path, size_t size) {
   const char *folder = getenv("K8055_BOARDS");
   snprintf(path, size, "%s/card%d.%s", folder ? folder : ".", card, suffix);
}

static board *currentBoard(void) {
   return current >= 0 && boards[current].open ? &boards[current] : NULL;
}

/* Reads the five numbers of the current board's cardN.in anew; all 0 when it is not open. */
static void readInputs(int in[5]) {
   char path[4096];
   FILE *f;
   int i;
   for (i = 0; i < 5; i++) in[i] = 0;
   if (!currentBoard()) return;
   boardPath(current, "in", path, sizeof path);
   if ((f = fopen(path, "r")) == NULL) return;
   if (fscanf(f, "%d %d %d %d %d", &in[0], &in[1], &in[2], &in[3], &in[4]) != 5)
      for (i = 0; i < 5; i++) in[i] = 0;
   fclose(f);
}

static void writeOutputs(board *b) {
   char path[4096];
   FILE *f;
   boardPath(current, "out", path, sizeof path);
   if ((f = fopen(path, "w")) == NULL) return;
   fprintf(f, "%d %d %d %d %d\n", b->digital & 0xFF, b->analog[0], b->analog[1], b->debounce[0], b->debounce[1]);
   fclose(f);
}

static int validChannel(int channel, int count) {
   return channel >= 1 && channel <= count;
}

int OpenDevice(int address) {
   char path[4096];
   FILE *f;
   if (address < 0 || address >= CARDS) return -1;
   boardPath(address, "in", path, sizeof path);
   if ((f = fopen(path, "r")) == NULL) return -1;
   fclose(f);
   boards[address].open = 1;
   return address;
}

void CloseDevice(void) {
   if (current >= 0) boards[current].open = 0;
}

int Version(void) {
   return 1;
}

int SetCurrentDevice(int address) {
   if (address < 0 || address >= CARDS || !boards[address].open) return -1;
   current = address;
   return address;
}

int ReadAnalogChannel(int channel) {
   int in[5];
   readInputs(in);
   return validChannel(channel, 2) ? in[channel] : 0;
}

void ReadAllAnalog(int *data1, int *data2) {
   int in[5];
   readInputs(in);
   *data1 = in[1];
   *data2 = in[2];
}

void OutputAllAnalog(int data1, int data2) {
   board *b = currentBoard();
   if (!b) return;
   b->analog[0] = data1;
   b->analog[1] = data2;
   writeOutputs(b);
}

void OutputAnalogChannel(int channel, int data) {
   board *b = currentBoard();
   if (!b || !validChannel(channel, 2)) return;
   b->analog[channel - 1] = data;
   writeOutputs(b);
}

void ClearAnalogChannel(int channel) {
   OutputAnalogChannel(channel, 0);
}

void SetAnalogChannel(int channel) {
   OutputAnalogChannel(channel, 255);
}

void WriteAllDigital(int data) {
   board *b = currentBoard();
   if (!b) return;
   b->digital = data & 0xFF;
   writeOutputs(b);
}

void ClearDigitalChannel(int channel) {
   board *b = currentBoard();
   if (b && validChannel(channel, 8)) WriteAllDigital(b->digital & ~(1 << (channel - 1)));
}

void ClearAllDigital(void) {
   WriteAllDigital(0);
}

void SetDigitalChannel(int channel) {
   board *b = currentBoard();
   if (b && validChannel(channel, 8)) WriteAllDigital(b->digital | (1 << (channel - 1)));
}

void SetAllDigital(void) {
   WriteAllDigital(0xFF);
}

int ReadDigitalChannel(int channel) {
   int in[5];
   readInputs(in);
   return validChannel(channel, 5) && (in[0] >> (channel - 1) & 1);
}

int ReadAllDigital(void) {
   int in[5];
   readInputs(in);
   return in[0] & 0x1F;
}

int ReadCounter(int counter) {
   int in[5];
   readInputs(in);
   return currentBoard() && validChannel(counter, 2) ? in[2 + counter] - boards[current].counterBase[counter - 1] : 0;
}

void ResetCounter(int counter) {
   int in[5];
   readInputs(in);
   if (currentBoard() && validChannel(counter, 2)) boards[current].counterBase[counter - 1] = in[2 + counter];
}

void SetCounterDebounceTime(int counter, int time) {
   board *b = currentBoard();
   if (!b || !validChannel(counter, 2)) return;
   b->debounce[counter - 1] = time;
   writeOutputs(b);
}
