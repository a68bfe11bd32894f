// Stand-in for the folder-tree script that jciMetasysNodes.js is written for, which no registry
// serves. gFld makes a node, insFld hangs it under a parent, and drawTree writes foldersTree into
// the page as nested, indented entries, each with its icon and its label linked into the main
// page's content frame. It always draws the whole tree open.
var ICONPATH = '', USETEXTLINKS = 1, STARTALLOPEN = 0, foldersTree = null;

function gFld(label, link) {
  return { label: label, link: link, children: [],
           iconSrc: ICONPATH + 'Default.gif', iconSrcClosed: ICONPATH + 'Default.gif' };
}

function insFld(parent, child) {
  parent.children.push(child);
  return child;
}

function drawTree() {
  (function draw(node, depth) {
    var entry = document.createElement('div'), icon = document.createElement('img'),
        label = document.createElement('a');
    entry.style.paddingLeft = (depth * 16) + 'px';
    icon.src = node.iconSrc;
    label.innerHTML = node.label;
    if (node.link) { label.href = node.link; label.target = 'content'; }
    entry.appendChild(icon);
    entry.appendChild(label);
    document.body.appendChild(entry);
    for (var i = 0; i < node.children.length; i++) draw(node.children[i], depth + 1);
  })(foldersTree, 0);
}
